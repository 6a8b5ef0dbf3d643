' Stores and reads back genetic-algorithm knowledge-base data in the database file at msPath:
' per-gene disabled flags, per-iteration run info, gene delete-effect statistics and
' discretization grids, plus summary text about which long and short rule tables exist. Every
' method opens its own connection and builds SQL by joining msName with a long or short table
' suffix, writing numbers through NumericToUS and dates through DateFormatToUS. The methods share
' class state: msPath, msName, mbDynamic, mnDiscretization, and the per-gene arrays
' manGeneUsedCount, manGeneDeleteCount and malistGeneDeleteEffect. The history overload of
' CheckKBs first calls the other two CheckKBs overloads, then GetNoOfIterations and GetInfo, and
' reads ini values. Exceptions that pass FilterNativeException are logged through LogError and not
' rethrown, so ByRef outputs keep whatever values they held when the error hit.
Option Strict On
Imports System.Data.OleDb
Imports OSUtility
Imports EldeLin
Imports System.Runtime.Serialization
Imports System.Runtime.InteropServices

Partial Public Class CGeneticAlgorithm
    Implements ISerializable

    'File to load from / save to.

    Public Sub SaveDisabledGenes(ByVal atGenes() As TypeInput,
                                 ByVal bLong As Boolean,
                                 ByVal anDisabled() As Integer)

        'Error handler
        Dim e As String = String.Empty
        ' Errors from anywhere below, including failing to open the connection, reach the outer
        ' Catch; the inner Try/Finally only makes sure the connection is disposed.
        Try

            'General declarations
            Dim sSQL As String

            'Database declarations
            Dim oConn As CADOConnection

            ' msName plus the long or short suffix, so each knowledge base and each side has its
            ' own disabled-gene table.
            Dim sTable As String

            Dim nGene As Integer
            Dim sValue As String

            Dim i As Integer

            Dim nSize As Integer

            'Create a new connection
            oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
            ' The Finally below runs on success and on failure, so the connection is released even
            ' when an insert throws.
            Try

                ' The table is created after the connection opens, and rows are inserted only when
                ' anDisabled has at least one entry; with Nothing or an empty array the table is
                ' created but stays without rows.
                oConn.Open()

                'Build table name
                sTable = msName & If(bLong, LONG_DISABLEDGENES_TABLE, SHORT_DISABLEDGENES_TABLE)

                'Create table
                CreateDisabledGenesTable(bLong)

                'Insert records
                If anDisabled IsNot Nothing AndAlso anDisabled.Length > 0 Then

                    ' nSize is the last index of atGenes, and the loop starts at 1, so index 0 is
                    ' not visited; for example five entries give rows for indices 1 to 4.
                    nSize = atGenes.Length - 1
                    For i = 1 To nSize


                        ' The gene's own number, not its array position, is what is written and
                        ' what is looked up in anDisabled.
                        nGene = atGenes(i).nNumber

                        ' Each row holds two values, the gene number and its flag; gene 12 listed
                        ' in anDisabled gives "12,True", so the insert reads VALUES(12,True).
                        sValue = NumericToUS(nGene) & ","
                        ' Contains does a linear search of anDisabled for every gene, so the work
                        ' grows with genes times disabled entries.
                        sValue &= If(anDisabled.Contains(nGene), "True", "False")

                        sSQL = "INSERT INTO [" & sTable & "] VALUES(" & sValue & ")"

                        oConn.ExecuteNonQuery(sSQL)

                    Next

                End If

                'Close connection
                oConn.Close()
                ' Setting oConn to Nothing right after Dispose makes the Finally skip a second
                ' Dispose on the success path.
                oConn.Dispose()
                oConn = Nothing

            Finally
                ' Reached with a live connection only when an exception left the normal path
                ' early.
                If Not oConn Is Nothing Then
                    oConn.Dispose()
                End If
            End Try

        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), e)
            'Critical error.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & e, False)
        End Try

    End Sub

    ''' <summary>
    ''' Appends one row for the current iteration to the long or short info table and, when asked,
    ''' folds this run's per-gene delete statistics into the shared genes table.
    ''' </summary>
    Public Sub SaveInfo(ByVal bLong As Boolean, ByVal bSaveIterations As Boolean, ByVal bSaveGeneStats As Boolean, ByVal nIter As Integer, ByVal nDeltaIter As Integer, ByVal dEndDate As Date, ByVal bLastDynamicGA As Boolean, ByVal fFitness As Single, ByVal fMaxFitness As Single, ByVal nNumRules As Integer)

        'Error handler
        Dim e As String = String.Empty
        ' Any error, including the early Return below, still passes through the inner Finally, so
        ' the connection is disposed on every exit path.
        Try

            'General declarations
            Dim sSQL As String
            ' Holds the comma-separated VALUES list for the info row.
            Dim sValue As String

            'Database declarations
            Dim sTable As String

            ''Gene info table
            Dim i As Integer

            ' Running total of iterations for a gene: the stored value plus nDeltaIter.
            Dim nDeltaIterations As Integer
            ' Running total of removals: the stored value plus this run's manGeneDeleteCount for
            ' the same row.
            Dim nRemoved As Integer

            Dim adt As DataTable
            Dim sType As String

            ' dFit, dPPT, dHR and dEC hold the means of the delete effects on fitness, PPT, HR and
            ' EC for one gene.
            Dim dFit As Double
            Dim dPPT As Double
            Dim dHR As Double
            Dim dEC As Double
            ' The Dev variables hold the matching population standard deviations.
            Dim dFitDev As Double
            Dim dPPTDev As Double
            Dim dHRDev As Double
            Dim dECDev As Double

            ' Loop variable over one gene's list of delete effects.
            Dim oEffect As CDeleteEffect

            ' Declared outside the inner Try so the Finally can see and dispose it.
            Dim oConn As CADOConnection

            'Set table name.
            sTable = msName & If(bLong, LONG_INFO_TABLE, SHORT_INFO_TABLE)

            'Long/short area
            sType = If(bLong, "Long", "Short")

            'Opens database and recordsets.
            oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)

            ' Open and close happen inside this Try so the Finally below always runs.
            Try

                'Open connection
                oConn.Open()

                'Save iterations.
                If bSaveIterations Then

                    ' The first column of the info row is the iteration number.
                    sValue = NumericToUS(nIter) & ","

                    'Dynamic GA, add also the end bar date...
                    If mbDynamic Then

                        ' In dynamic mode the second column is the end bar date as a # literal, so
                        ' the row becomes, for example, "15,#date#, 0.83,42" instead of
                        ' "15,0.83,42".
                        sValue &= "#" & DateFormatToUS(dEndDate) & "#, "

                    End If

                    ' An infinite or NaN fitness would not turn into a valid SQL numeric literal,
                    ' so it is stored as 0.
                    If Single.IsInfinity(fFitness) OrElse Single.IsNaN(fFitness) Then
                        fFitness = 0
                    End If

                    ' The last two columns are the fitness and the number of rules.
                    sValue &= NumericToUS(fFitness) & "," & NumericToUS(nNumRules)

                    sSQL = "INSERT INTO [" & sTable & "] VALUES(" & sValue & ")"

                    ' The info row is written even when the gene-stats branch below returns early.
                    oConn.ExecuteNonQuery(sSQL)

                End If

                'If more then 0 iteration then save stats
                If bSaveGeneStats AndAlso nDeltaIter > 0 Then

                    'Save gene stats. Check if we have to do this
                    If Not mbDynamic OrElse bLastDynamicGA Then

                        'Gene table
                        sTable = modDBUtils.SQLFixup(msName & GENES_TABLE)

                        'Builds sql string. Get structure to create the new rows
                        sSQL = "SELECT * FROM [" & sTable & "] WHERE [Signal]=0 Or [Signal]=" & If(bLong, 1, 2) & " ORDER BY [Number]"

                        'Get table
                        adt = oConn.GetDataTable(sSQL, sTable)

                        'Nothing to save?
                        If adt Is Nothing Then
                            ' Returning here still runs the Finally, so the connection is disposed
                            ' without reaching Close.
                            Return
                        End If

                        ' Row i is paired with index i of malistGeneDeleteEffect, manGeneUsedCount
                        ' and manGeneDeleteCount, so those arrays must follow this query's order:
                        ' genes with Signal 0 or the side's signal (1 long, 2 short), sorted by
                        ' Number.
                        For i = 0 To adt.Rows.Count - 1

                            ' Reset for each gene so that a gene with no recorded effects writes
                            ' zeros for all eight statistics.
                            dFit = 0.0
                            dPPT = 0.0
                            dHR = 0.0
                            dEC = 0.0
                            dFitDev = 0.0
                            dPPTDev = 0.0
                            dHRDev = 0.0
                            dECDev = 0.0

                            ' Either level can be Nothing; both are checked before the effect list
                            ' is enumerated.
                            If Me.malistGeneDeleteEffect IsNot Nothing Then
                                If Me.malistGeneDeleteEffect(i) IsNot Nothing Then
                                    For Each oEffect In Me.malistGeneDeleteEffect(i)
                                        dFit += oEffect.dFitness
                                        dPPT += oEffect.dPPT
                                        dHR += oEffect.dHR
                                        dEC += oEffect.dEC
                                    Next
                                    ' Means divide by the gene's used count, not by the number of
                                    ' effects in the list; when the count is 0 the sums stay
                                    ' undivided and the deviations stay 0.
                                    If Me.manGeneUsedCount(i) > 0 Then
                                        dFit /= Me.manGeneUsedCount(i)
                                        dPPT /= Me.manGeneUsedCount(i)
                                        dHR /= Me.manGeneUsedCount(i)
                                        dEC /= Me.manGeneUsedCount(i)

                                        ' Worked example: fitness effects 1 and 3 with a used
                                        ' count of 2 give mean 2, squared deviations 1 + 1 = 2, 2
                                        ' / 2 = 1, and square root 1.
                                        For Each oEffect In Me.malistGeneDeleteEffect(i)
                                            dFitDev += (oEffect.dFitness - dFit) ^ 2
                                            dPPTDev += (oEffect.dPPT - dPPT) ^ 2
                                            dHRDev += (oEffect.dHR - dHR) ^ 2
                                            dECDev += (oEffect.dEC - dEC) ^ 2
                                        Next
                                        ' Dividing by the count rather than count minus one gives
                                        ' the population standard deviation.
                                        dFitDev = (dFitDev / Me.manGeneUsedCount(i)) ^ 0.5
                                        dPPTDev = (dPPTDev / Me.manGeneUsedCount(i)) ^ 0.5
                                        dHRDev = (dHRDev / Me.manGeneUsedCount(i)) ^ 0.5
                                        dECDev = (dECDev / Me.manGeneUsedCount(i)) ^ 0.5
                                    End If
                                End If
                            End If

                            'Update iterations used.
                            nDeltaIterations = CInt(adt.Rows(i).Item("Iterations" & sType)) + nDeltaIter

                            'Update number of times gene were removed
                            nRemoved = CInt(adt.Rows(i).Item("Removed" & sType)) + Me.manGeneDeleteCount(i)

                            'Update
                            sSQL = "UPDATE [" & sTable & "] SET "
                            ' Iterations and Removed accumulate onto stored values, for example
                            ' 100 stored plus nDeltaIter 20 gives 120, while Used is overwritten
                            ' with this run's count.
                            sSQL &= "[Iterations" & sType & "]   = " & nDeltaIterations
                            sSQL &= ", [Used" & sType & "]         = " & Me.manGeneUsedCount(i)
                            sSQL &= ", [Removed" & sType & "]      = " & nRemoved
                            sSQL &= ", [DeltaFitness" & sType & "] = " & NumericToUS(dFit)
                            sSQL &= ", [DeltaPPT" & sType & "]     = " & NumericToUS(dPPT)
                            sSQL &= ", [DeltaHR" & sType & "]      = " & NumericToUS(dHR)
                            sSQL &= ", [DeltaEC" & sType & "]      = " & NumericToUS(dEC)
                            sSQL &= ", [StDev" & sType & "]        = " & NumericToUS(dFitDev)
                            sSQL &= ", [StDevPPT" & sType & "]     = " & NumericToUS(dPPTDev)
                            sSQL &= ", [StDevHR" & sType & "]      = " & NumericToUS(dHRDev)
                            sSQL &= ", [StDevEC" & sType & "]      = " & NumericToUS(dECDev)
                            ' Rows are matched by gene Number, the same key the SELECT sorted on.
                            sSQL &= " WHERE [Number] = " & CInt(adt.Rows(i).Item("Number"))

                            ' One UPDATE per gene row; nothing groups the updates, so an error
                            ' partway leaves earlier genes already updated.
                            oConn.ExecuteNonQuery(sSQL)
                        Next

                        ' The table is released only after every gene row has been written.
                        adt.Dispose()
                        adt = Nothing

                    End If

                End If

                'Close databases and recordsets.
                oConn.Close()

            Finally
                If Not oConn Is Nothing Then
                    oConn.Dispose()
                End If
            End Try

        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), e)
            'Critical error.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & e, False)
        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds the long or short gene-type array and boundary grid for nGenes genes from the grid
    ''' table rows selected up to dDate.
    ''' </summary>
    Public Sub LoadGrid(ByVal sUniqueID As String, ByVal nGenes As Integer, ByVal bLong As Boolean, ByVal dDate As Date)

        'Error handler
        Dim e As String = String.Empty
        Try

            'General declarations
            Dim sSQL As String

            'Database declarations
            Dim oConn As CADOConnection

            Dim sTable As String
            Dim adt As DataTable

            Dim i As Integer
            Dim j As Integer
            Dim nType As Integer

            'Create a new connection
            oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)

            'Empty current grid
            If bLong Then
                ' ReDim without Preserve clears old values. The grid has mnDiscretization - 1
                ' bound columns per gene, so mnDiscretization 5 gives bounds 0 to 3. A gene with
                ' no row keeps type 0 and all-zero bounds.
                ReDim mafGridLong(nGenes - 1, mnDiscretization - 2)
                ReDim manTypeLong(nGenes - 1)
            Else
                ReDim mafGridShort(nGenes - 1, mnDiscretization - 2)
                ReDim manTypeShort(nGenes - 1)
            End If

            'Select Records
            sTable = msName & If(bLong, LONG_GRID_TABLE, SHORT_GRID_TABLE)
            ' AddWhereStatement adds the date filter from Date.MinValue up to dDate for the chosen
            ' side.
            sSQL = "SELECT * FROM [" & sTable & "]"
            sSQL &= AddWhereStatement(Date.MinValue, dDate, False, bLong)

            'Open connection and select
            oConn.Open()

            ' The connection is opened only after the arrays are cleared, so a failure here leaves
            ' empty arrays of the new size.
            adt = oConn.GetDataTable(sSQL, sTable)

            ' With no table returned, the freshly cleared arrays stay as they are.
            If adt Is Nothing Then
                oConn.Close()
                oConn.Dispose()
                Return
            End If

            ' The row's ID is 1-based, so ID - 1 is the array index; an ID outside 1 to nGenes
            ' throws and ends the load in the error handler.
            For j = 0 To adt.Rows.Count - 1

                'Load gene
                nType = CInt(adt.Rows(j).Item("Type"))
                If bLong Then
                    manTypeLong(CInt(adt.Rows(j).Item("ID")) - 1) = CType(nType, enuGeneType)
                Else
                    manTypeShort(CInt(adt.Rows(j).Item("ID")) - 1) = CType(nType, enuGeneType)
                End If

                'Load grid if type = enuGeneType.enuContinuous
                If nType = enuGeneType.enuContinuous Then
                    ' Only continuous genes read bound columns; other types keep the zeros from
                    ' the ReDim.
                    For i = 0 To mnDiscretization - 2

                        ' Columns are named Bound0 up to Bound(mnDiscretization - 2) and must
                        ' exist in the grid table for each continuous row.
                        Dim value As Single = CSng(adt.Rows(j).Item("Bound" & i))

                        If bLong Then
                            mafGridLong(CInt(adt.Rows(j).Item("ID")) - 1, i) = value
                        Else
                            mafGridShort(CInt(adt.Rows(j).Item("ID")) - 1, i) = value
                        End If
                    Next
                End If
            Next

            ' Cleanup runs only on the normal path; an exception above goes straight to the Catch.
            adt.Dispose()
            adt = Nothing

            oConn.Close()
            oConn.Dispose()
            oConn = Nothing

        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), e)
            'Critical error.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & e, False)
        End Try

    End Sub

    ''' <summary>
    ''' Fills the long, short and data summary texts, the table-existence flags and the current
    ''' iteration counts for both sides, up to dEndDate.
    ''' </summary>
    Public Sub CheckKBs(ByVal dEndDate As Date,
                        ByRef bLong As Boolean,
                        ByRef bShort As Boolean,
                        ByRef bSamples As Boolean,
                        ByRef sLongInfo As String,
                        ByRef sShortInfo As String,
                        ByRef sDataInfo As String,
                        ByRef nCurIterationsLong As Integer,
                        ByRef nCurIterationsShort As Integer)


        'This procedure would better be called "LoadKBsInfoHistory"

        'Error handler
        Dim e As String = String.Empty
        ' Every ByRef output is written as soon as it is known, so an error partway leaves some
        ' filled and some at their prior values.
        Try

            'Ini declarations and settings
            Dim oIni As CIni = New CIni(msPath, msName)

            'Database declarations
            Dim dbINI As dao.Database

            'Sample dates
            Dim dtpCollStart As Date = #1/2/1970#

            'Info
            'Long
            Dim nIterationsLong As Integer
            ' Per-iteration fitness, delta fitness and rule counts from GetInfo; only the entry at
            ' the last index is used.
            Dim fFitnessLong() As Single
            Dim fDeltaFitnessLong() As Single
            Dim nRulesLong() As Integer
            ' The final fitness and rule count for the long side, shown in the summary.
            Dim fFitnessLast As Single
            Dim nRulesLast As Integer

            'Short
            Dim nIterationsShort As Integer
            Dim fFitnessShort() As Single
            Dim fDeltaFitnessShort() As Single
            Dim nRulesShort() As Integer
            Dim fFitnessShortLast As Single
            Dim nRulesShortLast As Integer

            'Dynamic GA dates
            Dim dStart As Date
            Dim dEnd As Date
            ' End of the data collection range shown in sDataInfo.
            Dim dtNext As Date

            ' Sample counts from the ini Samples section.
            Dim nNumSamplesLong As Integer
            Dim nNumSamplesShort As Integer

            'Symbols
            Dim nNumSymbols As Integer

            'Train periodicity
            Dim nTrainPeriodicity As enuPeriodicity
            ' Train compression, paired with the periodicity to describe the timeframe.
            Dim nTrainCompression As Short

            Dim oConn As CADOConnection
            Dim sTable As String
            Dim sSQL As String
            Dim adt As DataTable

            'Get number of symbols
            Me.CheckKBs(colGenes:=Nothing, tFilter:=New TypeGALookup, _
                        dDate:=dEndDate, sDisabledLong:="", sDisabledShort:="", _
                        nTrainBarsCount:=0, _
                        bLong:=bLong, nLongRules:=0, nLongSignals:=0, _
                        bShort:=bShort, nShortRules:=0, nShortSignals:=0, _
                        nNumSymbols:=nNumSymbols)

            'Check samples
            Me.CheckKBs(bLong:=False, bShort:=False, bSamples:=bSamples)

            'Long
            'Get number of iterations
            GetNoOfIterations(True, dEndDate, nIterationsLong)
            ' The count is returned to the caller even when it is zero.
            nCurIterationsLong = nIterationsLong

            'Get info
            If nIterationsLong > 0 Then

                ' Arrays get nIterationsLong + 1 elements, indices 0 to n; for 30 iterations they
                ' hold 31, and the value read is at index 30.
                ReDim fFitnessLong(nIterationsLong), fDeltaFitnessLong(nIterationsLong), nRulesLong(nIterationsLong)
                GetInfo(True, dEndDate, fFitnessLong, fDeltaFitnessLong, nRulesLong)

                ' Last entry taken as the final fitness and final rule count.
                fFitnessLast = fFitnessLong(nIterationsLong)
                nRulesLast = nRulesLong(nIterationsLong)

            End If

            'Short
            'Get number of iterations
            GetNoOfIterations(False, dEndDate, nIterationsShort)
            ' Same steps as the long side, for shorts.
            nCurIterationsShort = nIterationsShort

            'Get info
            If nIterationsShort > 0 Then

                ' Sized with one extra element so index nIterationsShort is valid.
                ReDim fFitnessShort(nIterationsShort), fDeltaFitnessShort(nIterationsShort), nRulesShort(nIterationsShort)
                GetInfo(False, dEndDate, fFitnessShort, fDeltaFitnessShort, nRulesShort)

                ' Final short fitness and rule count for the summary.
                fFitnessShortLast = fFitnessShort(nIterationsShort)
                nRulesShortLast = nRulesShort(nIterationsShort)


            End If

            'Open database, get creation date for the Data table
            dbINI = goDBEngine.OpenDatabase(msPath, False, True)

            'Open database and get sample & iterations info
            If bSamples Then

                ' DAO OpenDatabase with non-exclusive, read-only options; the Data table's
                ' LastUpdated stands in as the sample collection date.
                dtpCollStart = CType(dbINI.TableDefs(msName & DATA_TABLE).LastUpdated, Date)

            End If

            'Compute longs info
            If bLong Then

                'Get date
                dEnd = CType(dbINI.TableDefs(msName & LONG_INFO_TABLE).LastUpdated, Date)
                ' The reported run date is the later of the info table's LastUpdated and the
                ' sample table's.
                If dtpCollStart > dEnd Then dEnd = dtpCollStart

                'Build string
                sLongInfo = TL("A Genetic Algorithm for longs was run on %1.", CStr(dEnd)) & vbNewLine
                ' Final fitness is rounded to five decimals before it is shown as a percentage.
                sLongInfo &= TL("Number of Iterations: ") & NumericToUS(nIterationsLong) & ". " & vbNewLine
                sLongInfo &= TL("Final fitness: ") & NumericToUS(CSng(Math.Round(fFitnessLast, 5))) & " %. " & vbNewLine
                sLongInfo &= TL("Total number of rules found: ") & NumericToUS(nRulesLast) & ". " & vbNewLine

                'Get Number of samples
                nNumSamplesLong = oIni.LoadData("Samples", "NumLong", 0)
                ' The samples line is added only when the ini holds a positive count.
                If nNumSamplesLong > 0 Then
                    sLongInfo &= TL("Number of collected samples: ") & nNumSamplesLong & ". " & vbNewLine
                End If

            End If

            'Compute shorts info
            If bShort Then

                ' Same date rule as longs, using the short info table.
                dEnd = CType(dbINI.TableDefs(msName & SHORT_INFO_TABLE).LastUpdated, Date)
                If dtpCollStart > dEnd Then dEnd = dtpCollStart

                'Build string
                sShortInfo = TL("A Genetic Algorithm for shorts was run on %1.", CStr(dEnd)) & vbNewLine
                ' Same text layout as the long summary.
                sShortInfo &= TL("Number of Iterations: ") & NumericToUS(nIterationsShort) & ". " & vbNewLine
                sShortInfo &= TL("Final fitness: ") & NumericToUS(CSng(Math.Round(fFitnessShortLast, 5))) & " %. " & vbNewLine
                sShortInfo &= TL("Total number of rules found: ") & NumericToUS(nRulesShortLast) & ". " & vbNewLine

                'Get Number of samples
                nNumSamplesShort = oIni.LoadData("Samples", "NumShort", 0)
                ' Only added when the ini holds a positive short sample count.
                If nNumSamplesShort > 0 Then
                    sShortInfo &= TL("Number of collected samples: ") & nNumSamplesShort & ". " & vbNewLine
                End If

            End If

            'Close database
            dbINI.Close()

            'Get data collection dates

            If mbDynamic Then

                'We need start and end date
                oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)

                'KB that we are going to display
                sTable = SQLFixup(msName) & If(nIterationsLong > 0, LONG_RULES_TABLE, SHORT_RULES_TABLE)

                'Builds sql string
                sSQL = "SELECT * FROM [" & sTable & "]"
                ' The long rules table is used when any long iterations exist, otherwise the short
                ' one; the same flag picks the long or short date filter.
                sSQL &= AddWhereStatement(Date.MinValue, dEndDate, False, nIterationsLong > 0)

                oConn.Open()

                ' The SELECT is skipped when the rules table is absent, leaving dStart at its
                ' default.
                If oConn.TableExists(sTable) Then

                    adt = oConn.GetDataTable(sSQL, sTable)

                    ' dStart comes from the StartDate column of the first row returned.
                    If adt IsNot Nothing AndAlso adt.Rows.Count > 0 Then
                        dStart = CDate(adt.Rows(0).Item("StartDate"))
                    End If

                End If

                ' Closed here since this connection serves only the dynamic-mode lookup.
                oConn.Close()
                oConn.Dispose()

                ' In dynamic mode the range ends at the requested end date.
                dtNext = dEndDate

            Else

                ' Otherwise both dates come from the ini. The defaults fail the range check below:
                ' Today is not earlier than Today, and 1/1/1970 is not after 1/2/1970.
                dStart = CDate(oIni.LoadData("Samples", "StartDate", Today))
                dtNext = CDate(oIni.LoadData("Samples", "EndDate", #1/1/1970#))

            End If

            'Get train periodicity
            nTrainPeriodicity = CType(oIni.LoadData("Train", "Periodicity", -100), enuPeriodicity)
            ' -100 is the default returned when the Periodicity key is absent.
            nTrainCompression = CType(oIni.LoadData("Train", "Compression", 0), Short)

            'Got what we need
            oIni.Dispose()

            'Add data info if present.
            If (bLong Or bShort) AndAlso dStart < Today And dtNext > #1/2/1970# AndAlso dStart > #1/2/1970# Then
                ' Without a stored periodicity the Timeframe line is left out.
                If Not nTrainPeriodicity = -100 Then
                    ' The periodicity and compression are wrapped in a CPeriod to produce a
                    ' readable timeframe.
                    sDataInfo = vbNewLine & "Timeframe: " & CPeriod.GetDescription(New CPeriod(nTrainPeriodicity, nTrainCompression), CType(0, CPeriod.enuCPeriodDescription)) & "."
                End If
                ' Date range line appended after the optional timeframe line.
                sDataInfo &= vbNewLine & "Data Collection Date Range: " & dStart & " to " & dtNext & "."
                ' The symbol count comes from the CheckKBs overload called at the top.
                If nNumSymbols > 0 Then
                    sDataInfo &= vbNewLine & "Number of Symbols: " & nNumSymbols.ToString
                End If

                'Pad
                If Not bLong Then
                    ' With no long summary, the data text is pushed down by five blank lines.
                    sDataInfo = vbNewLine & vbNewLine & vbNewLine & vbNewLine & vbNewLine & sDataInfo
                End If

            End If

        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), e)
            'Critical error.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & e, False)
        End Try

    End Sub

    ''' <summary>
    ''' Sets each flag by whether the long rules, short rules and sample data tables exist for
    ''' msName.
    ''' </summary>
    Public Sub CheckKBs(ByRef bLong As Boolean, ByRef bShort As Boolean, ByRef bSamples As Boolean)

        'Error handler
        Dim e As String = String.Empty

        ' Any error leaves the remaining flags at their incoming values.
        Try

            'General declarations
            Dim oConn As CADOConnection

            'Open database and get sample & iterations info
            oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)

            ' Existence checks need an open connection.
            oConn.Open()

            'Long
            bLong = oConn.TableExists(msName & LONG_RULES_TABLE)

            'Short
            bShort = oConn.TableExists(msName & SHORT_RULES_TABLE)

            'Samples
            bSamples = oConn.TableExists(msName & DATA_TABLE)

            'Close oConn
            oConn.Close()
            ' Disposed on the normal path only; an exception skips this.
            oConn.Dispose()

        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), e)
            'Critical error.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & e, False)
        End Try

    End Sub

    ''' <summary>
    ''' Reads the train bar count and distinct symbol count, checks the rules tables and, when
    ''' colGenes is given, loads both rule sets to count rules and signal hits.
    ''' </summary>
    Public Sub CheckKBs(ByVal colGenes As Collection,
                        ByVal tFilter As TypeGALookup,
                        ByVal dDate As Date,
                        ByVal sDisabledLong As String, _
                        ByVal sDisabledShort As String,
                        ByRef nTrainBarsCount As Integer,
                        ByRef bLong As Boolean,
                        ByRef nLongRules As Integer,
                        ByRef nLongSignals As Integer,
                        ByRef bShort As Boolean,
                        ByRef nShortRules As Integer,
                        ByRef nShortSignals As Integer,
                        ByRef nNumSymbols As Integer)

        'Check long and short KBs
        'This procedure would better be called "LoadKBsInfo"

        'Error handler
        Dim e As String = String.Empty

        ' Values already assigned before an error stay in the ByRef outputs.
        Try

            'Ini declarations and settings
            Dim oIni As CIni = New CIni(msPath, msName)

            'Database declarations
            Dim oConn As CADOConnection = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)

            'Recordset declarations
            Dim adt As DataTable
            ' Reused for the symbol count query.
            Dim sSQL As String
            ' Reused for the data, long rules and short rules table names.
            Dim sTable As String

            'General declarations
            Dim i As Integer

            'Rules 
            Dim atLong() As CChromosome = Nothing
            ' Filled by LoadRules; stays Nothing when loading fails.
            Dim atShort() As CChromosome = Nothing

            'Train bars
            nTrainBarsCount = oIni.LoadData("TrainBarsCount", "Value", 0)

            'Open connection to get number of symbols
            oConn.Open()

            'Get number of symbols
            sTable = msName & DATA_TABLE
            ' Counts distinct Symbol values in the data table through a subquery.
            sSQL = "SELECT COUNT(*) AS NumSymbols FROM (SELECT DISTINCT Symbol FROM [" & sTable & "])"

            ' Without a data table nNumSymbols keeps its incoming value.
            If oConn.TableExists(sTable) Then

                adt = oConn.GetDataTable(sSQL, sTable)
                ' The count query returns exactly one row, read by the NumSymbols alias.
                nNumSymbols = CInt(adt.Rows(0).Item("NumSymbols"))

                If mbDynamic Then
                    ' In dynamic mode the ini value is replaced: 8 symbols times mnBarsPriorTo 250
                    ' gives 2000.
                    nTrainBarsCount = nNumSymbols * mnBarsPriorTo
                End If

                ' Released here; the connection stays open for the rules checks below.
                adt.Dispose()

            End If

            ' The ini is needed only for the train bar count.
            oIni.Dispose()

            'Long
            sTable = msName & LONG_RULES_TABLE
            ' Set first from table existence and forced to True further down whenever colGenes is
            ' given, whatever LoadRules returns.
            bLong = oConn.TableExists(sTable)

            If colGenes IsNot Nothing Then

                ' Counts come from the chromosomes LoadRules returns: nLongRules is the number of
                ' rules and nLongSignals the sum of their Hits.
                If LoadRules(colGenes, True, msName, CountInputs(colGenes, True), dDate, True, tFilter, False, enuGALookupType.enuPPT, Nothing, atLong) Then

                    'Loaded KB
                    nLongRules = atLong.Length

                    'Loaded Signals
                    nLongSignals = 0
                    ' For example, three rules with 4, 0 and 7 hits give 11 signals.
                    For i = 0 To atLong.Length - 1
                        nLongSignals += atLong(i).Hits
                    Next

                End If

                ' True whenever colGenes is given, even if LoadRules returned False.
                bLong = True

            End If

            'Short
            sTable = msName & SHORT_RULES_TABLE
            ' Same steps as the long side, using the short rules table.
            bShort = oConn.TableExists(sTable)

            If colGenes IsNot Nothing Then

                ' Same LoadRules call with the long flag False.
                If LoadRules(colGenes, False, msName, CountInputs(colGenes, False), dDate, True, tFilter, False, enuGALookupType.enuPPT, Nothing, atShort) Then

                    'Loaded KB
                    nShortRules = atShort.Length

                    'Loaded Signals
                    nShortSignals = 0
                    ' Sum of Hits over all short rules.
                    For i = 0 To atShort.Length - 1
                        nShortSignals += atShort(i).Hits
                    Next

                End If

                ' Forced True in the same way as bLong.
                bShort = True

            End If

            ' Closed only on the normal path.
            oConn.Close()
            oConn.Dispose()

        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), e)
            'Critical error.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & e, False)
        End Try

    End Sub

    ''' <summary>
    ''' Fills anDisabled with the numbers of genes flagged disabled for one side, in ascending gene
    ''' order.
    ''' </summary>
    Public Sub DisabledGenes(ByVal dEndDate As Date, ByVal bLong As Boolean, ByRef anDisabled() As Integer)

        'Error handler
        Dim e As String = String.Empty

        ' With no table or no disabled rows, anDisabled is left as the caller passed it.
        Try

            'General declarations
            Dim i As Integer

            'Database declarations
            Dim sSQL As String

            'Recordset declarations
            Dim adt As DataTable = Nothing

            ' Uses the same name as SaveDisabledGenes, so both methods work on one table.
            Dim sTable As String
            ' One disabled gene number read from the table.
            Dim nDisabled As Integer

            ' Opened and closed before the rows are copied into anDisabled.
            Dim oConn As CADOConnection


            'Open connection
            oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
            ' Opened before the table check, which needs a live connection.
            oConn.Open()

            sTable = msName & If(bLong, LONG_DISABLEDGENES_TABLE, SHORT_DISABLEDGENES_TABLE)

            If oConn.TableExists(sTable) Then

                'Get disabled genes
                sSQL = "SELECT * FROM [" & sTable & "] WHERE [Disabled] = True"
                ' In dynamic mode only rows whose Date equals dEndDate are read.
                If mbDynamic Then
                    sSQL &= " And [Date] = #" & DateFormatToUS(dEndDate) & "#"
                End If
                ' Ascending order makes anDisabled come out sorted by gene number.
                sSQL &= " ORDER BY [Gene] ASC"

                adt = oConn.GetDataTable(sSQL, sTable)

            End If

            ' The rows are read afterwards from the returned DataTable.
            oConn.Close()
            oConn.Dispose()


            If adt Is Nothing OrElse adt.Rows.Count = 0 Then
                Return
            End If

            ' Replaces any previous contents with one slot per disabled row.
            ReDim anDisabled(adt.Rows.Count - 1)

            For i = 0 To adt.Rows.Count - 1

                'Load disabled gene
                nDisabled = CInt(adt.Rows(i).Item("Gene"))

                ' Position i holds the i-th disabled gene in ascending order.
                anDisabled(i) = nDisabled

            Next

            ' The connection is already closed, so only the table needs releasing.
            adt.Dispose()

        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), e)
            'Critical error.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & e, False)
        End Try

    End Sub

End Class
