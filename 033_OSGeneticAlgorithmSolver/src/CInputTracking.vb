' Keeps a per-name Jet database table of candidate inputs keyed by a hash, and picks which
' untested inputs a genetic algorithm run should try next. SaveServerInputs upserts server ranks
' and run counts, SaveTrackingStats writes test results back, and SetTracking_InputBeenUsed marks
' a gene's input as tested; each of these first calls CreateInputTrackingTable so the table
' exists. GetInputsToTry reads untested rows for one side, drops inputs already in the current
' genes or too similar to ones chosen, and mixes random and top-ranked picks. It repeats the
' selection until ValidateNewInputs reports no missing custom-price scripts. Rows are matched by
' CalculateInputHash, so a row is only hit when the same formula, symbol, condition, type and side
' are hashed.
Imports EldeLin
Imports OSUtility
Imports OSVBA
Imports System.Data.OleDb
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Text

Partial Public Class CInputTracking
    ''' <summary>
    ''' Suffix appended to the caller's name to form the table name, so each name gets its own
    ''' tracking table in the same database file.
    ''' </summary>
    Public Const INPUT_TRACKING_TABLE As String = "_ServerInputTracking"

    ''' <summary>
    ''' Primary key of the table, produced by CalculateInputHash; used as the key of every
    ''' SortedList this class builds.
    ''' </summary>
    Public msInputHash As String
    ''' <summary>
    ''' Side the row belongs to; GetInputsToTry only reads rows whose Long column matches the
    ''' requested side.
    ''' </summary>
    Public mbLong As Boolean
    Public mnSignal As enuAISignalType

    Public msInput As String
    Public msInputSymbol As String
    Public msInputCondition As String
    Public mnInputType As enuAIMeasurementType
    Public moSystem As CSystemBase
    Public mfServerRankPPT As Single
    ''' <summary>
    ''' The PPT, HR and EC rank/run pairs are chosen by fitness type in GetInputsToTry: profit, APR
    ''' and any other type use PPT, hit rate uses HR and equity curve uses EC.
    ''' </summary>
    Public mnServerNumRunsPPT As Integer
    Public mfServerRankHR As Single
    Public mnServerNumRunsHR As Integer
    Public mfServerRankEC As Single
    Public mnServerNumRunsEC As Integer

    ''' <summary>
    ''' Set only by SetTracking_InputBeenUsed; rows with this set are excluded from GetInputsToTry.
    ''' </summary>
    Public mbBeenTested As Boolean
    Public mdDateTested As Date
    ''' <summary>
    ''' Delta fitness columns are filled by SaveTrackingStats from the gene's long or short
    ''' statistics, and start at zero when the row is inserted.
    ''' </summary>
    Public mfDeltaFitness As Single
    Public mfStdDevDeltaFitness As Single
    Public mfDeltaFitnessPPT As Single
    Public mfStdDevDeltaFitnessPPT As Single
    Public mfDeltaFitnessHR As Single
    Public mfStdDevDeltaFitnessHR As Single
    Public mfDeltaFitnessEC As Single
    Public mfStdDevDeltaFitnessEC As Single


    ''' <summary>
    ''' Creates the tracking table for sName unless it already exists, so callers may invoke it
    ''' before every write. Exceptions accepted by FilterNativeException, which also fills
    ''' sErrorDescription, are logged and swallowed here as in the other methods; any others
    ''' propagate.
    ''' </summary>
    Public Shared Sub CreateInputTrackingTable(ByVal sDBPath As String, ByVal sName As String)
        Dim sErrorDescription As String = String.Empty
        Try
            Dim sSQL As String
            Dim sTable As String

            Using oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sDBPath)
                oConn.Open()

                sTable = sName & INPUT_TRACKING_TABLE

                ' Returning inside the Using block still disposes the connection.
                If oConn.TableExists(sTable) Then Return

                ' Every column is NOT NULL, which is why the INSERT in SaveServerInputs has to
                ' supply placeholder values for the test columns.
                sSQL = "CREATE TABLE [" & SQLFixup(sName & INPUT_TRACKING_TABLE) & "] " & _
                    "([InputHash]                TEXT(255) PRIMARY KEY NOT NULL, " & _
                    "[Input]                    TEXT(255) NOT NULL, " & _
                    "[InputSymbol]              TEXT(255) NOT NULL, " & _
                    "[InputCondition]           TEXT(255) NOT NULL, " & _
                    "[InputType]                INT NOT NULL, " & _
                    "[Long]                     BIT NOT NULL, " & _
                    "[ServerRankPPT]            FLOAT NOT NULL, " & _
                    "[ServerNumRunsPPT]         INT NOT NULL, " & _
                    "[ServerRankHR]             FLOAT NOT NULL," & _
                    "[ServerNumRunsHR]          INT NOT NULL, " & _
                    "[ServerRankEC]             FLOAT NOT NULL," & _
                    "[ServerNumRunsEC]          INT NOT NULL, " & _
                    "[BeenTested]               BIT NOT NULL, " & _
                    "[DateTested]               DATE NOT NULL, " & _
                    "[DeltaFitness]             FLOAT NOT NULL, " & _
                    "[StdDevDeltaFitness]       FLOAT NOT NULL, " & _
                    "[DeltaFitnessPPT]          FLOAT NOT NULL, " & _
                    "[StdDevDeltaFitnessPPT]    FLOAT NOT NULL, " & _
                    "[DeltaFitnessHR]           FLOAT NOT NULL, " & _
                    "[StdDevDeltaFitnessHR]     FLOAT NOT NULL, " & _
                    "[DeltaFitnessEC]           FLOAT NOT NULL, " & _
                    "[StdDevDeltaFitnessEC]     FLOAT NOT NULL " & _
                    ")"

                oConn.ExecuteNonQuery(sSQL)

                oConn.Close()
            End Using
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErrorDescription)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrorDescription, False)
        End Try
    End Sub

    ''' <summary>
    ''' Upserts the server rank and run-count columns for each input: an UPDATE by hash is tried
    ''' first, and an INSERT runs only when no row matched. Columns other than these six are never
    ''' changed for existing rows, so test results and the tested flag survive a re-save.
    ''' </summary>
    Public Shared Sub SaveServerInputs(ByVal sDBPath As String, ByVal sName As String, ByVal colInputTracking As SortedList(Of String, CInputTracking))
        Dim sErrorDescription As String = String.Empty
        Dim sSQL As String
        Dim nResult As Integer

        Try
            CreateInputTrackingTable(sDBPath, sName)

            Using oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sDBPath)
                oConn.Open()
                For Each oInputTracking As CInputTracking In colInputTracking.Values
                    ' NumericToUS formats the Single values for the SQL text; integers are
                    ' concatenated directly.
                    sSQL = "UPDATE [" & SQLFixup(sName & INPUT_TRACKING_TABLE) & "] " & _
                        "SET [ServerRankPPT]=" & NumericToUS(oInputTracking.mfServerRankPPT) & ", " & _
                        "    [ServerNumRunsPPT]=" & oInputTracking.mnServerNumRunsPPT & ", " & _
                        "    [ServerRankHR]=" & NumericToUS(oInputTracking.mfServerRankHR) & ", " & _
                        "    [ServerNumRunsHR]=" & oInputTracking.mnServerNumRunsHR & ", " & _
                        "    [ServerRankEC]=" & NumericToUS(oInputTracking.mfServerRankEC) & ", " & _
                        "    [ServerNumRunsEC]=" & oInputTracking.mnServerNumRunsEC & " " & _
                        "WHERE [InputHash]='" & SQLFixup(oInputTracking.msInputHash) & "'"

                    nResult = oConn.ExecuteNonQuery(sSQL)

                    ' Zero affected rows means the hash is new, so a full row is inserted instead.
                    If nResult = 0 Then
                        sSQL = "INSERT INTO [" & SQLFixup(sName & INPUT_TRACKING_TABLE) & "] " & _
                            "([InputHash], [Input], [InputSymbol], [InputCondition], [InputType], [Long], " & _
                            "[ServerRankPPT], [ServerNumRunsPPT], [ServerRankHR], [ServerNumRunsHR], [ServerRankEC], [ServerNumRunsEC], " & _
                            "[BeenTested], [DateTested], " & _
                            "[DeltaFitness], [StdDevDeltaFitness], " & _
                            "[DeltaFitnessPPT], [StdDevDeltaFitnessPPT], " & _
                            "[DeltaFitnessHR], [StdDevDeltaFitnessHR], " & _
                            "[DeltaFitnessEC], [StdDevDeltaFitnessEC] " & _
                            ") VALUES " & _
                            "('" & SQLFixup(oInputTracking.msInputHash) & "', " & _
                            "'" & SQLFixup(oInputTracking.msInput) & "', " & _
                            "'" & SQLFixup(oInputTracking.msInputSymbol) & "', " & _
                            "'" & SQLFixup(oInputTracking.msInputCondition) & "', " & _
                            CInt(oInputTracking.mnInputType) & ", " & _
                            oInputTracking.mbLong & ", " & _
                            NumericToUS(oInputTracking.mfServerRankPPT) & ", " & _
                            oInputTracking.mnServerNumRunsPPT & ", " & _
                            NumericToUS(oInputTracking.mfServerRankHR) & ", " & _
                            oInputTracking.mnServerNumRunsHR & ", " & _
                            NumericToUS(oInputTracking.mfServerRankEC) & ", " & _
                            oInputTracking.mnServerNumRunsEC & ", " & _
                            "0, " & _
                            "'1/1/1970', " & _
                            "0, 0, 0, 0, 0, 0, 0, 0 " & _
                            ") "

                        nResult = oConn.ExecuteNonQuery(sSQL)
                    End If
                Next

                oConn.Close()
            End Using
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErrorDescription)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrorDescription, False)
        End Try
    End Sub

    ''' <summary>
    ''' Writes one side's delta fitness statistics for each gene back to its tracking row. It only
    ''' updates, so a gene whose hash has no row is silently skipped, because the affected-row count
    ''' is not checked.
    ''' </summary>
    Public Shared Sub SaveTrackingStats(ByVal sDBPath As String, ByVal sName As String, ByVal atGenes() As TypeInput, ByVal bLong As Boolean)
        Dim sErrorDescription As String = String.Empty
        Try
            CreateInputTrackingTable(sDBPath, sName)
            Dim sInputHash As String
            Dim sSQL As String
            Dim nResult As Integer

            Using oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sDBPath)
                oConn.Open()
                For Each tGene As TypeInput In atGenes
                    ' Only genes that ran at least 100 iterations on the chosen side are saved;
                    ' for example, 99 long iterations with bLong True leaves that row unchanged.
                    If If(bLong, tGene.nIterationsLong, tGene.nIterationsShort) >= 100 Then
                        ' The hash must use the same arguments that produced the stored key,
                        ' including bLong, or the UPDATE matches nothing.
                        sInputHash = CalculateInputHash(tGene.sFormula, tGene.sSymbol, tGene.sCondition, tGene.nType, bLong)
                        sSQL = "UPDATE [" & SQLFixup(sName & INPUT_TRACKING_TABLE) & "] " & _
                            "SET [DeltaFitness]=" & NumericToUS(If(bLong, tGene.dDeltaFitnessLong, tGene.dDeltaFitnessShort)) & ", " & _
                            "    [StdDevDeltaFitness]=" & NumericToUS(If(bLong, tGene.dDFStDevLong, tGene.dDFStDevShort)) & ", " & _
                            "    [DeltaFitnessPPT]=" & NumericToUS(If(bLong, tGene.dDeltaPPTLong, tGene.dDeltaPPTShort)) & ", " & _
                            "    [StdDevDeltaFitnessPPT]=" & NumericToUS(If(bLong, tGene.dStDevPPTLong, tGene.dStDevPPTShort)) & ", " & _
                            "    [DeltaFitnessHR]=" & NumericToUS(If(bLong, tGene.dDeltaHRLong, tGene.dDeltaHRShort)) & ", " & _
                            "    [StdDevDeltaFitnessHR]=" & NumericToUS(If(bLong, tGene.dStDevHRLong, tGene.dStDevHRShort)) & ", " & _
                            "    [DeltaFitnessEC]=" & NumericToUS(If(bLong, tGene.dDeltaECLong, tGene.dDeltaECShort)) & ", " & _
                            "    [StdDevDeltaFitnessEC]=" & NumericToUS(If(bLong, tGene.dStDevECLong, tGene.dStDevECShort)) & " " & _
                            "WHERE [InputHash]='" & SQLFixup(sInputHash) & "'"

                        nResult = oConn.ExecuteNonQuery(sSQL)
                    End If
                Next

                oConn.Close()
            End Using
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErrorDescription)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrorDescription, False)
        End Try
    End Sub

    ''' <summary>
    ''' Marks as tested the tracking row of the gene numbered nNumber in the name's _GAGenes table.
    ''' Nothing is updated when that gene number has no row, since sInputHash then stays empty.
    ''' </summary>
    Public Shared Sub SetTracking_InputBeenUsed(ByVal sDBPath As String, ByVal sName As String, ByVal nNumber As Integer, ByVal bLong As Boolean)
        Dim sErrorDescription As String = String.Empty
        Try
            Dim sInputHash As String = ""

            CreateInputTrackingTable(sDBPath, sName)

            Dim sSQL As String
            Dim nResult As Integer

            Using oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sDBPath)
                oConn.Open()

                sSQL = "SELECT * FROM [" & SQLFixup(sName & "_GAGenes") & "] WHERE [Number]=" & nNumber
                Using oResults As System.Data.Common.DbDataReader = oConn.GetDataReader(sSQL)
                    If oResults.Read() Then
                        ' The condition is hashed as an empty string, so this only matches
                        ' tracking rows whose hash was computed with an empty condition.
                        sInputHash = CalculateInputHash(CStr(oResults("Measurement")), CStr(oResults("Symbol")), "", CType(CInt(oResults("Type")), enuAIMeasurementType), bLong)
                    End If
                End Using

                If sInputHash.Length > 0 Then
                    sSQL = "UPDATE [" & SQLFixup(sName & INPUT_TRACKING_TABLE) & "] " & _
                        "SET [BeenTested]=1 " & _
                        "WHERE [InputHash]='" & SQLFixup(sInputHash) & "'"

                    nResult = oConn.ExecuteNonQuery(sSQL)
                End If

                oConn.Close()
            End Using
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErrorDescription)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrorDescription, False)
        End Try
    End Sub

    ''' <summary>
    ''' Chooses up to nNumExploration + nNumHighQuality untested inputs for one side. It first picks
    ''' at random for exploration, then fills the rest in ranked order, skipping inputs already in
    ''' colGenes, inputs similar to ones already picked, and inputs that failed validation. When the
    ''' catch runs, the function ends without a Return, so the caller gets Nothing.
    ''' </summary>
    Public Shared Function GetInputsToTry(ByVal sDBPath As String, ByVal sName As String, ByVal bLong As Boolean, ByVal colGenes As Collection, ByVal nFitness As CGeneticAlgorithm.enuFitnessType, ByVal nNumHighQuality As Integer, ByVal nNumExploration As Integer, ByVal delValidateInput As DelegateValidateInput) As SortedList(Of String, CInputTracking)
        Dim sErrorDescription As String = String.Empty
        Try
            Dim colRanks As New List(Of CInputTracking)
            Dim colReturn As New SortedList(Of String, CInputTracking)
            Dim colFailed As New SortedList(Of String, CInputTracking)
            Dim oInput As CInputTracking
            Dim sSQL As String
            Dim sRankField As String
            Dim sNumRunsField As String
            Dim sStrategy As String

            ' Maps the fitness type to the rank and run-count columns the ordering uses; APR and
            ' unlisted types share the profit columns.
            Select Case nFitness
                Case CGeneticAlgorithm.enuFitnessType.enuHitRate
                    sRankField = "ServerRankHR"
                    sNumRunsField = "ServerNumRunsHR"
                Case CGeneticAlgorithm.enuFitnessType.enuEquityCurve
                    sRankField = "ServerRankEC"
                    sNumRunsField = "ServerNumRunsEC"
                Case CGeneticAlgorithm.enuFitnessType.enuProfit
                    sRankField = "ServerRankPPT"
                    sNumRunsField = "ServerNumRunsPPT"
                Case CGeneticAlgorithm.enuFitnessType.enuAPR
                    sRankField = "ServerRankPPT"
                    sNumRunsField = "ServerNumRunsPPT"
                Case Else
                    sRankField = "ServerRankPPT"
                    sNumRunsField = "ServerNumRunsPPT"
            End Select

            ' The strategy passed to validation is the database file name without its extension.
            sStrategy = Path.GetFileNameWithoutExtension(sDBPath)

            Using oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sDBPath)
                oConn.Open()

                ' Rows with at least 10 server runs come first, then higher rank, then Input
                ' alphabetically. For example, a row with 12 runs and rank 0.5 is placed ahead of
                ' one with 3 runs and rank 0.9.
                sSQL = "SELECT * FROM [" & SQLFixup(sName & INPUT_TRACKING_TABLE) & "] " & _
                       "WHERE [BeenTested]=0 " & _
                       "AND [Long]=" & bLong & " " & _
                       "ORDER BY IIF(" & sNumRunsField & ">=10, 1, 0) DESC, [" & sRankField & "] DESC, [Input] ASC"

                Using oResults As System.Data.Common.DbDataReader = oConn.GetDataReader(sSQL)
                    Do While oResults.Read()
                        oInput = New CInputTracking(oResults)
                        If InCurrentGA(oInput, bLong, colGenes) Then
                            'Do Nothing
                        Else
                            colRanks.Add(oInput)
                        End If
                    Loop
                End Using

                oConn.Close()
            End Using

            'do an initial exploration
            Dim nIntialIterationsProtection As Integer = 0
            ' Exploration stops at nNumExploration picks or after five attempts per wanted pick,
            ' since repeats and similar inputs can be rejected indefinitely; with nNumExploration
            ' at 0 it never runs.
            Do While colReturn.Count < nNumExploration AndAlso nIntialIterationsProtection < nNumExploration * 5
                'Randoming selecting 1 until we have x or none are left.
                Dim nRand = CInt(Rnd() * (colRanks.Count + 0.5))
                If nRand >= 0 AndAlso nRand < colRanks.Count Then
                    oInput = colRanks(nRand)
                    If Not colReturn.ContainsKey(oInput.msInputHash) AndAlso Not colFailed.ContainsKey(oInput.msInputHash) AndAlso Not SimilarInputExists(colReturn, colGenes, bLong, oInput) Then
                        colReturn.Add(oInput.msInputHash, oInput)
                    End If
                End If
                nIntialIterationsProtection += 1
            Loop

            ' Each pass fills the remaining slots in ranked order. Validation removes failing
            ' custom-price inputs and records them in colFailed, so the next pass skips them and
            ' refills from lower-ranked rows.
            Do
                For Each oInput In colRanks
                    ' Once the list is full the pass stops; if colRanks runs out first, fewer
                    ' inputs are returned.
                    If colReturn.Count < nNumHighQuality + nNumExploration Then
                        If Not colReturn.ContainsKey(oInput.msInputHash) AndAlso Not colFailed.ContainsKey(oInput.msInputHash) AndAlso Not SimilarInputExists(colReturn, colGenes, bLong, oInput) Then
                            colReturn.Add(oInput.msInputHash, oInput)
                        End If
                    Else
                        Exit For
                    End If
                Next
            Loop While Not ValidateNewInputs(sStrategy, sName, colReturn, delValidateInput, colFailed)

            Return colReturn
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErrorDescription)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrorDescription, False)
        End Try
    End Function

    ''' <summary>
    ''' Called by ValidateNewInputs with the suffixed strategy name; the script files it leaves
    ''' behind decide which inputs count as invalid.
    ''' </summary>
    Public Delegate Sub DelegateValidateInput(ByVal sStrategy As String, ByVal sUniqueID As String, ByVal colInputs As SortedList(Of String, CInputTracking))

    ''' <summary>
    ''' Returns False when any custom-price input lacked its script; those inputs are removed from
    ''' colInputs and added to colFailed. Invalid inputs of other types stay in colInputs and do not
    ''' affect the result.
    ''' </summary>
    Private Shared Function ValidateNewInputs(ByVal sStrategy As String, ByVal sName As String, _
                                              ByVal colInputs As SortedList(Of String, CInputTracking), _
                                              ByVal delValidateInput As DelegateValidateInput, _
                                              ByVal colFailed As SortedList(Of String, CInputTracking)) As Boolean
        ' Identity mapping from 1-based gene number to 1-based position in colInputs, so gene N
        ' refers to the Nth key in sorted order.
        Dim colGeneMapping As New SortedList(Of Integer, Integer)
        Dim colInvalid As New SortedList(Of Integer, Integer)
        Dim bOK As Boolean = True
        Dim nIndex As Integer = 1
        Dim sRoot As String
        Dim sKey As String

        ' The suffix is applied before both the delegate call and the script root, so both work
        ' under the same strategy name.
        sStrategy = sStrategy & "_AutoInputCheck"
        sRoot = CIDE.ScriptNameFix(sStrategy & "_" & sName & "_")

        For Each sInputKey As String In colInputs.Keys
            colGeneMapping.Add(nIndex, nIndex)
            nIndex += 1
        Next

        ' The delegate must run before the file check, since DetermineInputsWhichDontCompile only
        ' looks for the files on disk.
        delValidateInput.Invoke(sStrategy, sName, colInputs)
        DetermineInputsWhichDontCompile(sStrategy, sRoot, colGeneMapping, colInvalid)

        For Each nIndex In colInvalid.Keys.Reverse 'always must start with the bottom of the list so as not to mess up the indexing
            ' Gene numbers are 1-based while SortedList key positions are 0-based, hence the minus
            ' one.
            sKey = colInputs.Keys(nIndex - 1)
            ' Only the custom-price types are removed; other types are left in place even when
            ' their script is missing.
            If colInputs(sKey).mnInputType = enuAIMeasurementType.enuCustomPrice Or colInputs(sKey).mnInputType = enuAIMeasurementType.enuExternalCustomPrice Then
                bOK = False
                If Not colFailed.ContainsKey(sKey) Then
                    colFailed.Add(sKey, colInputs(sKey))
                End If
                colInputs.Remove(sKey)
            End If
        Next

        Return bOK
    End Function

    ''' <summary>
    ''' Fills colInvalid with the mapped number of each gene whose script text file, named root plus
    ''' "Gene" plus the gene number, does not exist. colInvalid is cleared first, so it only
    ''' reflects this call.
    ''' </summary>
    Public Shared Sub DetermineInputsWhichDontCompile(ByVal sStrategy As String, ByVal sVBARootName As String, ByVal colGeneMapping As SortedList(Of Integer, Integer), ByVal colInvalid As SortedList(Of Integer, Integer))
        Dim sErrorDescription As String = String.Empty
        Dim sChartScriptPath As String
        Dim sStudyScriptPath As String
        Dim sRoot As String

        Try
            colInvalid.Clear()

            For Each nIndex As Integer In colGeneMapping.Keys
                If colGeneMapping.ContainsKey(nIndex) Then
                    sRoot = sVBARootName & "Gene" & nIndex
                    ' The chart and study paths are built the same way, so the check below amounts
                    ' to a single existence test.
                    sChartScriptPath = UserAppPath & "\VBA" & CIDE.GetScriptDirectory(enumVBAScriptType.enuMeasurement, sStrategy) & "\" & sRoot & ".txt"
                    sStudyScriptPath = UserAppPath & "\VBA" & CIDE.GetScriptDirectory(enumVBAScriptType.enuMeasurement, sStrategy) & "\" & sRoot & ".txt"

                    If Not File.Exists(sChartScriptPath) AndAlso Not File.Exists(sStudyScriptPath) Then
                        colInvalid.Add(colGeneMapping(nIndex), colGeneMapping(nIndex))
                    End If
                End If
            Next
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErrorDescription)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrorDescription, False)
        End Try
    End Sub

    '''<summary>
    ''' Temporary custom won't be in our GA.
    ''' </summary>
    Private Shared Function InCurrentGA(ByVal oInput As CInputTracking, ByVal bLong As Boolean, ByVal colGenes As Collection) As Boolean
        Dim tGene As TypeInput
        Dim sInputHash As String
        Dim nIndex As Integer
        Dim nCount As Integer

        nCount = colGenes.Count
        ' colGenes is a VB Collection and is indexed from 1.
        For nIndex = 1 To nCount
            tGene = CType(colGenes(nIndex), TypeInput)
            ' Genes whose signal is the opposite side are ignored; every other gene is hashed as
            ' if on the requested side and compared with the row's key.
            If Not tGene.nSignal = If(bLong, enuAISignalType.enuShort, enuAISignalType.enuLong) Then
                sInputHash = CalculateInputHash(tGene.sFormula, tGene.sSymbol, tGene.sCondition, tGene.nType, bLong)
                If sInputHash = oInput.msInputHash Then
                    Return True
                End If
            End If
        Next

        Return False
    End Function

    '''<summary>
    '''When we add in new items, let's see if we already have a very similar symbol in there (id: close, current close)
    ''' Temporary custom won't be in our GA.
    '''</summary>
    Private Shared Function SimilarInputExists(ByVal colInputs As SortedList(Of String, CInputTracking), ByVal colGenes As Collection, ByVal bLong As Boolean, ByVal oInput As CInputTracking) As Boolean
        Dim tGene As TypeInput
        ' The reduced form is computed before the loop below reuses oInput as its loop variable,
        ' so the comparison still uses the candidate passed in.
        Dim sReduced As String = ReduceInput(oInput.msInput, oInput.msInputSymbol, oInput.msInputCondition, oInput.mnInputType)
        Dim sReducedCompare As String
        Dim nIndex As Integer
        Dim nCount As Integer

        nCount = colGenes.Count
        For nIndex = 1 To nCount
            tGene = CType(colGenes(nIndex), TypeInput)
            If Not tGene.nSignal = If(bLong, enuAISignalType.enuShort, enuAISignalType.enuLong) Then
                sReducedCompare = ReduceInput(tGene.sFormula, tGene.sSymbol, tGene.sCondition, tGene.nType)

                If sReducedCompare = sReduced Then
                    Return True
                End If
            End If
        Next

        For Each oInput In colInputs.Values
            sReducedCompare = ReduceInput(oInput.msInput, oInput.msInputSymbol, oInput.msInputCondition, oInput.mnInputType)

            If sReducedCompare = sReduced Then
                Return True
            End If
        Next

        Return False
    End Function

    Private Shared Function ReduceInput(ByVal sFormula As String, ByVal sInputSymbol As String, ByVal sInputCondition As String, ByVal nInputType As enuAIMeasurementType) As String
        Dim sResult As String
        Dim nIndex As Integer

        ' Concatenating the enum gives its numeric value; because digits are stripped below, the
        ' type adds only its separator and does not tell types apart.
        sResult = sFormula & ";" & sInputCondition & ";" & sInputSymbol & ";" & nInputType

        sResult = sResult.ToLower().Trim()

        ' Removes every digit, parenthesis, space and tab. For example, formula "Average(Close,
        ' 10)", condition ">= 5", symbol "ABC" and type 3 reduce to "averageclose,;>;abc;".
        For nIndex = 0 To ("0123456789() " & vbTab).Length - 1
            sResult = sResult.Replace(("0123456789() " & vbTab)(nIndex), "")
        Next

        ' Folding >= into > and <= into < makes inclusive and strict comparisons reduce to the
        ' same string.
        sResult = sResult.Replace(">=", ">")
        sResult = sResult.Replace("<=", "<")

        sResult = sResult.Trim()

        Return sResult
    End Function

    ''' <summary>
    ''' Builds the row key: the fields are joined, lowercased and stripped of spaces (tabs are
    ''' kept), then hashed with HMAC-SHA512 over their UTF-16 bytes. The 64-byte digest becomes 88
    ''' Base64 characters, so with the 4-character prefix the key is 92 characters and fits the
    ''' TEXT(255) key column.
    ''' </summary>
    Public Shared Function CalculateInputHash(ByVal sInput As String, ByVal sInputSymbol As String, ByVal sInputCondition As String, ByVal nInputType As enuAIMeasurementType, ByVal bLong As Boolean) As String
        Dim sErrorDescription As String = String.Empty
        Try
            Dim sResult As String
            ' bLong becomes "true" or "false" after lowercasing, so the same input gets different
            ' keys for long and short.
            sResult = (sInput & CInt(nInputType) & sInputSymbol & ";" & bLong & sInputCondition).ToLower().Replace(" ", "")

            ' Every stored key depends on this key, so changing it would stop existing rows from
            ' matching any new hash.
            Dim byteKey As Byte() = Convert.FromBase64String("HMACKEYPLACEHOLDER==")

            Using hmacsha512 As New HMACSHA512(byteKey)
                Dim bytes As Byte() = hmacsha512.ComputeHash(Encoding.Unicode.GetBytes(sResult))
                ' The prefix is part of the stored key, so keys produced by any other scheme never
                ' compare equal to these.
                sResult = "V2: " & Convert.ToBase64String(bytes)
            End Using

            Return sResult
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErrorDescription)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrorDescription, False)
        End Try
    End Function

End Class
