' Turns raw gene data into bin numbers and manages the Jet database tables that hold a trained
' knowledge base, kept separately for the long and the short side. RescaleDataSet builds the
' per-gene threshold grid (mafGridLong or mafGridShort) from the data and rewrites the data as bin
' indices. DiscretizeData reuses a grid, loading it through LoadGrid when none is in memory. Both
' rely on DiscretizeSample for the bin choice, so a grid must be filled before any sample is
' binned. DumpRule and GetTrainedDates read gene names and training dates back, while DeleteKBs
' and DeleteSamples drop tables whose names are built from msName. Database work opens a
' short-lived connection to msPath, and most public methods log exceptions accepted by
' FilterNativeException through LogError.
Option Explicit On
Option Strict On

Imports System.io
Imports System.Runtime.Serialization
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports OSUtility.CADOConnection
Imports OSUtility.CIni
Imports OSUtility.modMath
Imports OSUtility.modAIFunctions
Imports OSUtility.modDBUtils
Imports OSUtility.modAITypes
Imports EldeLin.CThreadStream
Imports EldeLin.modLocalize
Imports EldeLin.modOTError
Imports EldeLin.CException

Partial Public Class CGeneticAlgorithm
    Implements ISerializable


    ''' <summary>
    ''' Builds a readable listing of one chromosome: its own ToString text, then one line per gene
    ''' whose bin is not enuNA, each naming an input read from the genes table. Gene positions are
    ''' matched to table rows by read order, so gene i is labeled with the i-th row that passes the
    ''' Signal filter.
    ''' </summary>
    Public Function DumpRule(ByVal oChromosome As CChromosome, ByVal bLong As Boolean) As String
        Dim lIndex As Integer
        Dim sNativeStack As String = String.Empty

        Try
            Dim listInputs As New SortedList(Of Integer, String)
            Dim sTmp As String = ""
            Dim i As Integer
            Dim sRecordset As String

            Using osConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
                With osConn
                    .Open()
                    ' Rows for the opposite side are excluded, so a long listing keeps rows whose
                    ' Signal is anything other than short. The row order here defines the gene
                    ' numbering used below.
                    sRecordset = "SELECT * FROM [" & SQLFixup(msName & GENES_TABLE) & "] WHERE [Signal]<>" & If(bLong, CStr(CInt(enuAISignalType.enuShort)), CStr(CInt(enuAISignalType.enuLong)))
                    Using rs As System.Data.Common.DbDataReader = .GetDataReader(sRecordset)
                        Do While rs.Read()
                            ' The key is the zero-based read position. Measurement and symbol are
                            ' joined and trimmed, so an empty symbol leaves no trailing space.
                            listInputs.Add(lIndex, (CStr(rs("Measurement")) & " " & CStr(rs("Symbol"))).Trim())
                            lIndex += 1
                        Loop
                    End Using
                    .Close()
                End With
            End Using

            sTmp = oChromosome.ToString()

            For i = 0 To oChromosome.Genes.Length - 1
                If oChromosome.Genes(i) <> enuGeneBinValue.enuNA Then
                    ' listInputs is looked up by gene position, so the chromosome must not have
                    ' more genes than rows read above. Example: gene 3 in bin 2 whose row reads M
                    ' and S gives "Gene 3; Bin: 2 M S".
                    sTmp &= "Gene " & CStr(i) & "; Bin: " & CStr(oChromosome.Genes(i)) & " " & listInputs(i) & vbNewLine
                End If
            Next i

            DumpRule = sTmp

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            ' When the filter accepts an exception, it is logged with the native stack the filter
            ' captured, and the function then returns Nothing.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Converts records lStartRec through lNumRec - 1 of afDataSet into bin numbers in
    ''' anDiscreteData, using the stored grid for one side, and hands that grid back through afBins.
    ''' lNumRec acts as an exclusive end index, not a count.
    ''' </summary>
    Public Sub DiscretizeData(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal afDataSet(,) As Single, _
                              ByRef anDiscreteData(,) As Integer, ByRef afBins(,) As Single, ByVal bLong As Boolean, ByVal nGenes As Integer, _
                              ByVal anSigTypes() As Integer, ByVal dDate As DateTime)
        Dim sNativeStack As String = String.Empty

        Try
            ' The grid is loaded from the database only when the chosen side has none in memory,
            ' so a grid built by RescaleDataSet or by an earlier call is reused as is.
            If (bLong And mafGridLong Is Nothing) Or (Not bLong And mafGridShort Is Nothing) Then
                LoadGrid(msName, nGenes, bLong, dDate)
            End If

            Dim i As Integer
            Dim j As Integer
            Dim lCol As Integer
            Dim afLocal(,) As Single
            Dim antypeLocal() As enuGeneType

            If bLong Then
                afLocal = mafGridLong
                antypeLocal = manTypeLong
            Else
                afLocal = mafGridShort
                antypeLocal = manTypeShort
            End If

            ' afDataSet is indexed gene first and record second, with genes numbered from 1.
            ' anDiscreteData is indexed record first, with packed zero-based columns.
            For i = lStartRec To lNumRec - 1
                lCol = 0
                For j = 1 To mnNumGenes
                    ' Only genes whose signal type suits this side get an output column, and lCol
                    ' counts those kept, so the columns stay dense. Example for a long run with
                    ' types Both, Short and Long for genes 1 to 3: gene 1 fills column 0, gene 2
                    ' is skipped and gene 3 fills column 1.
                    If anSigTypes(j) = enuAISignalType.enuBoth _
                        Or (bLong And anSigTypes(j) = enuAISignalType.enuLong) _
                        Or (Not bLong And anSigTypes(j) = enuAISignalType.enuShort) Then

                        ' The grid row and the gene type are taken by the packed column, so the
                        ' grid must have been built with the same filtered gene order.
                        anDiscreteData(i, lCol) = DiscretizeSample(antypeLocal(lCol), afDataSet(j, i), afLocal, lCol)
                        lCol += 1
                    End If
                Next j
            Next i

            ' Hands back a reference to the grid array itself, so the caller and this object share
            ' it.
            afBins = afLocal

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the threshold grid for one side from the data, then rewrites afDiscreteData in place,
    ''' replacing each value by its bin number. It also fills anLookup with the record indices that
    ''' fall in each bin of each gene. It returns False with the data untouched when fewer than
    ''' three bins are configured or when there are fewer records than bins. In the second case, the
    ''' grid and anLookup have already been reallocated empty.
    ''' </summary>
    Public Function RescaleDataSet(ByVal nNumGenes As Integer, ByVal nNumRecs As Integer, ByVal bHasSymbolInput As Boolean, ByVal bHasFilter As Boolean, ByRef afDiscreteData()() As Single, ByVal bLong As Boolean, ByRef anLookup As List(Of Integer)(,)) As Boolean
        Dim i As Integer
        Dim j As Integer
        Dim x As Integer
        Dim lCol As Integer
        Dim y As Integer
        Dim lBin As Integer
        Dim anTotals(,) As Integer
        Dim lMaxBins As Integer
        Dim sNativeStack As String = String.Empty

        Try
            Dim listUniqueVals As New SortedList(Of Single, Single)

            Try
                If mnDiscretization < 3 Then
                    RescaleDataSet = False
                    Exit Function
                End If

                Dim typeLocal() As enuGeneType

                If bLong Then
                    ReDim mafGridLong(nNumGenes - 1, mnDiscretization - 2)      'mnDesc is # bins, there are N-1 transitions - also we want an extra bin for high values only.. see DiscretizeSample()
                    typeLocal = manTypeLong
                Else
                    ReDim mafGridShort(nNumGenes - 1, mnDiscretization - 2)     'mnDesc is # bins, there are N-1 transitions - also we want an extra bin for high values only.. see DiscretizeSample()
                    typeLocal = manTypeShort
                End If

                lMaxBins = mnDiscretization

                If bHasSymbolInput Then
                    ' Symbol and group inputs use their value directly as a bin, so the bin range
                    ' must reach the larger of the two list sizes. Example: 5 bins with 12 symbols
                    ' gives 12 bin slots per gene.
                    lMaxBins = Math.Max(lMaxBins, Math.Max(CInt(mlistSymbols.Count), CInt(mlistGroups.Count)))
                End If

                'The number of bins is based on the initial discretization but if an individual gene
                'has more symbols than that, the count of these symbols will determine the max number
                'of bins
                ReDim anLookup(nNumGenes - 1, lMaxBins - 1)
                lCol = 0

                If nNumRecs < mnDiscretization Then
                    RescaleDataSet = False
                    Exit Function
                End If

                Dim anSortedData(nNumRecs - 1) As Single
                Dim afLocalData(nNumRecs - 1) As Single

                For i = 0 To nNumGenes - 1
                    ' Only continuous genes get thresholds. Rows for binary and nominal genes stay
                    ' zero, because DiscretizeSample ignores the grid for them.
                    If typeLocal(i) = enuGeneType.enuContinuous Then
                        'we need to get this info from the data so the grid can be created here
                        Dim fBin As Single

                        listUniqueVals.Clear()

                        For j = 0 To nNumRecs - 1
                            afLocalData(j) = afDiscreteData(i)(j)

                            ' Unique values are collected only until there is one more than the
                            ' bin count. That is enough to tell whether the quantile rule below
                            ' applies, and the sorted list keeps them in ascending order.
                            If (listUniqueVals.Count <= mnDiscretization) Then
                                If Not listUniqueVals.ContainsKey(afDiscreteData(i)(j)) Then
                                    listUniqueVals.Add(afDiscreteData(i)(j), afDiscreteData(i)(j))
                                End If
                            End If
                        Next

                        Array.Sort(afLocalData)
                        For j = 0 To mnDiscretization - 2
                            If (listUniqueVals.Count > mnDiscretization) Then
                                ' With more distinct values than bins, thresholds are taken from
                                ' the sorted copy at equal steps. CInt applies to nNumRecs /
                                ' mnDiscretization - 1 before the multiplication. With 100 records
                                ' and 5 bins the step is 19, so the thresholds are the values at
                                ' sorted positions 19, 38, 57 and 76.
                                fBin = afLocalData(CInt(nNumRecs / mnDiscretization - 1) * (j + 1))
                            Else
                                If j + 1 < listUniqueVals.Count Then
                                    ' With few distinct values, each threshold sits midway between
                                    ' neighbouring distinct values, so each distinct value lands
                                    ' in its own bin.
                                    fBin = (listUniqueVals.Keys(j) + listUniqueVals.Keys(j + 1)) / 2
                                Else
                                    ' Once the distinct values run out, each further threshold is
                                    ' 1 above the previous one, so the grid stays ascending.
                                    ' Example with values 1, 2 and 3 and 5 bins: thresholds 1.5,
                                    ' 2.5, 3.5 and 4.5.
                                    fBin += 1.0F
                                End If
                            End If

                            If bLong Then
                                mafGridLong(i, j) = fBin
                            Else
                                mafGridShort(i, j) = fBin
                            End If
                        Next
                    End If
                Next

                ' Bin sizes are counted first, so each lookup list can be created with its final
                ' capacity before any record index is added.
                ReDim anTotals(nNumGenes - 1, lMaxBins - 1)

                'The number of bins is based on the initial discretization but if an individual gene
                'has more symbols than that, the count of these symbols will determine the max number
                'of bins
                For x = 0 To nNumRecs - 1
                    For y = 0 To nNumGenes - 1
                        ' This pass reads the original values; the data is only overwritten in the
                        ' next pass.
                        lBin = DiscretizeSample(typeLocal(y), afDiscreteData(y)(x), If(bLong, mafGridLong, mafGridShort), y)
                        anTotals(y, lBin) += 1
                    Next
                Next

                For y = 0 To nNumGenes - 1
                    For x = 0 To lMaxBins - 1
                        anLookup(y, x) = New List(Of Integer)(anTotals(y, x))
                    Next
                Next

                For x = 0 To nNumRecs - 1

                    For y = 0 To nNumGenes - 1

                        ' The bin is computed from the original value before it is written back
                        ' over it, and record index x is filed under that gene and bin.
                        lBin = DiscretizeSample(typeLocal(y), afDiscreteData(y)(x), If(bLong, mafGridLong, mafGridShort), y)
                        afDiscreteData(y)(x) = lBin
                        anLookup(y, lBin).Add(x)
                    Next

                Next

                RescaleDataSet = True

                Exit Function

            Catch e As OutOfMemoryException
                ' When memory runs out, the user is shown a localized hint and the exception is
                ' rethrown to the outer handler.
                MsgBox(TL("Try collecting fewer data samples (use a smaller data collection period And/Or symbol list), " & TL("Or decreasing the number of genes Or discretization intervals.")), MsgBoxStyle.Exclamation, TL("Insufficient memory"))
                Throw
            End Try

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Maps one value of one gene to a bin index. Values at or beyond the Single range limits go to
    ''' bin 0. A continuous value goes to the index of the first threshold it is below, or to
    ''' mnDiscretization - 1 when it is at or above every threshold. With thresholds 1.5, 2.5, 3.5
    ''' and 4.5, the value 2 gives bin 1 and the value 5 gives bin 4. Binary and nominal values are
    ''' converted with CInt, which rounds to the nearest integer, and that number is used as the
    ''' bin.
    ''' </summary>
    Private Function DiscretizeSample(ByVal nType As enuGeneType, ByVal fDataSample As Single, ByVal afGrid(,) As Single, ByVal nGeneNumber As Integer) As Integer
        If fDataSample <= Single.MinValue OrElse fDataSample >= Single.MaxValue Then Return 0

        If nType = enuGeneType.enuContinuous Then
            Dim i As Integer

            For i = 0 To mnDiscretization - 2
                If fDataSample < afGrid(nGeneNumber, i) Then
                    Exit For
                End If
            Next i

            ' When no threshold stops the loop, the For counter ends one past its last value,
            ' which is the extra top bin.
            Return i
        ElseIf nType = enuGeneType.enuBinary Then
            Return CInt(fDataSample)
        Else '(enuType = enuNominal)
            Return CInt(fDataSample)
        End If
    End Function

    ''' <summary>
    ''' Collects the training dates of one knowledge base across both sides. A side is consulted
    ''' only when its grid table exists, and a date present on both sides appears once.
    ''' </summary>
    Public Function GetTrainedDates(ByVal sUniqueID As String, ByRef adDates() As Date) As Boolean
        Dim sNativeStack As String = String.Empty

        Try
            Dim bHasLong As Boolean
            Dim bHasShort As Boolean
            Dim dDate As DateTime
            Dim lOldSize As Integer
            Dim adLongDates() As Date = Nothing
            Dim adShortDates() As Date = Nothing

            bHasLong = CheckGridTable(True)
            bHasShort = CheckGridTable(False)

            ' Returns False when neither grid table exists or neither info table yields a date;
            ' adDates is then left unchanged.
            If Not (bHasLong Or bHasShort) Then
                GetTrainedDates = False
                Exit Function
            End If

            If bHasLong Then GetRuleArrays(msPath, sUniqueID, True, adLongDates)
            If bHasShort Then GetRuleArrays(msPath, sUniqueID, False, adShortDates)

            If adLongDates Is Nothing AndAlso adShortDates Is Nothing Then
                GetTrainedDates = False
                Exit Function
            ElseIf adShortDates Is Nothing Then
                adDates = adLongDates
            ElseIf adLongDates Is Nothing Then
                adDates = adShortDates
            Else
                ' When both sides have dates, short dates missing from the long list are appended
                ' one at a time and the merged list is sorted. A single side is returned in the
                ' order GetRuleArrays read it.
                adDates = adLongDates
                For Each dDate In adShortDates
                    lOldSize = UBound(adDates)
                    If Array.IndexOf(adDates, dDate) < 0 Then
                        ReDim Preserve adDates(lOldSize + 1)
                        adDates(lOldSize + 1) = dDate
                    End If
                Next
                Array.Sort(adDates)
            End If

            GetTrainedDates = True

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Fills adDates, which callers pass empty, with each distinct Date from the side's info table
    ''' rows where Iteration = 1. It skips a side that mnRunFor excludes from the run. The query
    ''' orders the dates only when mbDynamic is set.
    ''' </summary>
    Private Sub GetRuleArrays(ByVal sPath As String, ByVal sUniqueID As String, ByVal bLong As Boolean, ByRef adDates() As Date)
        Dim sSQL As String
        Dim i As Integer
        Dim lOldSize As Integer
        Dim sTable As String
        Dim dDate As DateTime
        Dim oDT As DataTable
        Dim osConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sPath)

        ' This check runs before Open, so a skipped side never queries the database.
        If (bLong And mnRunFor = enuRunFor.enuShorts) Or (Not bLong And mnRunFor = enuRunFor.enuLongs) Then Exit Sub

        osConn.Open()
        Try

            sTable = sUniqueID & If(bLong, LONG_INFO_TABLE, SHORT_INFO_TABLE)
            sSQL = "SELECT * FROM [" & sTable & "] WHERE Iteration = 1"
            If mbDynamic Then sSQL &= " ORDER BY Date ASC"
            oDT = osConn.GetDataTable(sSQL, sTable)

            ' Leaving here still runs the Finally block, which closes and disposes the connection.
            If oDT Is Nothing Then Exit Sub

            For i = 0 To oDT.Rows.Count - 1
                dDate = CDate(oDT.Rows(i)("Date"))
                If adDates Is Nothing OrElse Array.IndexOf(adDates, dDate) < 0 Then
                    ' The array grows by one slot for each new date; a date already present is
                    ' skipped.
                    ReDim Preserve adDates(lOldSize)

                    adDates(lOldSize) = dDate
                    lOldSize += 1
                End If
            Next

            oDT.Dispose()
            oDT = Nothing

        Finally
            osConn.Close()
            osConn.Dispose()
            osConn = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Removes every stored training result for both sides, then resets the per-input training
    ''' statistics in colGenes to zero.
    ''' </summary>
    Public Sub DeleteKBs(ByVal colGenes As Microsoft.VisualBasic.Collection, ByVal bWipeDeletedInputFlag As Boolean)
        Dim sNativeStack As String = String.Empty

        Try
            Dim input As TypeInput
            Dim colNewGenes As New Microsoft.VisualBasic.Collection
            Dim i As Integer

            DeleteGridTable(True)
            DeleteGridTable(False)
            ' True as the last argument also clears this side's edited-rule entry in the INI file.
            DeleteRulesTable(True, bWipeDeletedInputFlag, True)
            DeleteRulesTable(False, bWipeDeletedInputFlag, True)
            DeleteInfoTable(True)
            DeleteInfoTable(False)
            DeleteStatsTable(True)
            DeleteStatsTable(False)
            DeleteDisabledGenesTable(True)
            DeleteDisabledGenesTable(False)

            ' Passing Nothing for colGenes means only the tables are removed.
            If colGenes Is Nothing Then Exit Sub

            For i = 1 To colGenes.Count  'Reset all dynamic genes to original values...
                input = CType(colGenes(i), TypeInput)
                input.nIterationsLong = 0
                input.nIterationsShort = 0
                input.nUsedLong = 0
                input.nUsedShort = 0
                input.nRemovedLong = 0
                input.nRemovedShort = 0
                input.dDeltaFitnessLong = 0
                input.dDeltaFitnessShort = 0
                input.dDFStDevLong = 0
                input.dDFStDevShort = 0
                input.dDeltaPPTLong = 0
                input.dDeltaPPTShort = 0
                input.dStDevPPTLong = 0
                input.dStDevPPTShort = 0
                input.dDeltaHRLong = 0
                input.dDeltaHRShort = 0
                input.dStDevHRLong = 0
                input.dStDevHRShort = 0
                input.dDeltaECLong = 0
                input.dDeltaECShort = 0
                input.dStDevECLong = 0
                input.dStDevECShort = 0
                input.dCVLong = 0
                input.dCVShort = 0
                colNewGenes.Add(input)
            Next i

            ' The caller's collection object is emptied and refilled with the reset entries, so it
            ' holds the values changed above. The entries are added back without keys, so any keys
            ' it had are lost.
            Do While colGenes.Count > 0
                colGenes.Remove(1)
            Loop

            For i = 1 To colNewGenes.Count
                input = CType(colNewGenes(i), TypeInput)
                colGenes.Add(input)
            Next i

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    ''' <summary>
    ''' Reports only whether the side's grid table exists, discarding the row check done by the
    ''' two-argument overload.
    ''' </summary>
    Public Function CheckGridTable(ByVal bLong As Boolean) As Boolean
        Dim bHasBounds As Boolean
        Dim sNativeStack As String = String.Empty

        Try
            CheckGridTable = CheckGridTable(bLong, bHasBounds)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns whether the side's grid table exists and sets bHasBounds when the table also has at
    ''' least one row. bHasBounds is cleared first, so it is False whenever the table is missing.
    ''' </summary>
    Public Function CheckGridTable(ByVal bLong As Boolean, ByRef bHasBounds As Boolean) As Boolean
        Dim sNativeStack As String = String.Empty

        Try
            Dim sTable As String = SQLFixup(msName & If(bLong, LONG_GRID_TABLE, SHORT_GRID_TABLE))
            Dim sSQL As String
            Dim bTableFound As Boolean

            bHasBounds = False
            Using osConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
                With osConn
                    .Open()

                    bTableFound = .TableExists(sTable)
                    If bTableFound Then
                        sSQL = "SELECT Count(*) FROM [" & sTable & "]"
                        bHasBounds = CInt(.ExecuteScalar(sSQL)) > 0
                    End If

                    .Close()
                End With
            End Using

            CheckGridTable = bTableFound

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Drops the sample data table, its numbered continuation tables starting at suffix 2, and the
    ''' symbol and group tables for msName.
    ''' </summary>
    Public Sub DeleteSamples()
        Dim sNativeStack As String = String.Empty

        Try
            Dim i As Integer = 2

            Using osConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
                With osConn
                    .Open()
                    If .TableExists(msName & DATA_TABLE) Then .ExecuteNonQuery("DROP TABLE [" & msName & "_Data]")

                    ' Numbered tables are dropped in sequence up to the first missing number, so a
                    ' gap stops the sweep and any tables with higher numbers remain.
                    Do While .TableExists(msName & DATA_TABLE & i.ToString)
                        .ExecuteNonQuery("DROP TABLE [" & msName & DATA_TABLE & i.ToString & "]")
                        i += 1
                    Loop
                    If .TableExists(msName & SYMBOLS_TABLE) Then .ExecuteNonQuery("DROP TABLE [" & msName & "_Symbols]")
                    If .TableExists(msName & GROUPS_TABLE) Then .ExecuteNonQuery("DROP TABLE [" & msName & "_Groups]")

                    .Close()
                    .Dispose()
                End With
            End Using

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    ''' <summary>
    ''' Drops the side's grid table through the given connection. The existence check opens a
    ''' separate connection of its own.
    ''' </summary>
    Private Sub DeleteGridTable(ByVal oConn As CADOConnection, ByVal bLong As Boolean)
        Dim sTable As String = SQLFixup(msName) & If(bLong, LONG_GRID_TABLE, SHORT_GRID_TABLE)

        If CheckGridTable(bLong) Then oConn.ExecuteNonQuery("DROP TABLE [" & sTable & "]")
    End Sub

    Public Sub DeleteGridTable(ByVal bLong As Boolean)
        Dim sNativeStack As String = String.Empty

        Try
            Dim osConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)

            With osConn
                .Open()
                DeleteGridTable(osConn, bLong)
                .Close()
                .Dispose()
            End With

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    ''' <summary>
    ''' Drops the side's rules table and its numbered continuations from 2 up to the first gap. It
    ''' can also reset BeenTested to 0 in the server input tracking table, and empty this side's
    ''' EditedRules entry in the GeneEditing section of the INI file.
    ''' </summary>
    Private Sub DeleteRulesTable(ByVal oConn As CADOConnection, ByVal bLong As Boolean, ByVal bWipeDeletedInputFlag As Boolean, ByVal bWipeMarkedRules As Boolean)
        Dim i As Integer = 2
        Dim sTable As String
        Dim sSQL As String
        Dim lNumRows As Integer

        sTable = SQLFixup(msName) & If(bLong, LONG_RULES_TABLE, SHORT_RULES_TABLE)

        If oConn.TableExists(sTable) Then oConn.ExecuteNonQuery("DROP TABLE [" & sTable & "]")
        Do While oConn.TableExists(sTable & i.ToString)
            oConn.ExecuteNonQuery("DROP TABLE [" & sTable & i.ToString & "]")
            i += 1
        Loop
        If bWipeDeletedInputFlag Then
            If oConn.TableExists(msName & "_ServerInputTracking") Then
                sSQL = "UPDATE [" & SQLFixup(msName & "_ServerInputTracking") & "] SET BeenTested=0"
                lNumRows = oConn.ExecuteNonQuery(sSQL)
            End If
        End If

        If bWipeMarkedRules Then
            Using osIni As New CIni(msPath, msName)
                osIni.SaveData("GeneEditing", If(bLong, "EditedRules-L", "EditedRules-S"), "")
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Opens a connection for the private overload and closes it once that overload returns.
    ''' </summary>
    Public Sub DeleteRulesTable(ByVal bLong As Boolean, ByVal bWipeDeletedInputFlag As Boolean, ByVal bWipeMarkedRules As Boolean)
        Dim sNativeStack As String = String.Empty

        Try
            Using osConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)

                With osConn
                    .Open()
                    DeleteRulesTable(osConn, bLong, bWipeDeletedInputFlag, bWipeMarkedRules)
                    .Close()
                    .Dispose()
                End With
            End Using

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    ''' <summary>
    ''' Drops the side's stats table when it exists; a missing table is not an error.
    ''' </summary>
    Private Sub DeleteStatsTable(ByVal oConn As CADOConnection, ByVal bLong As Boolean)
        Dim sTable As String

        sTable = SQLFixup(msName) & If(bLong, LONG_STATS_TABLE, SHORT_STATS_TABLE)

        If oConn.TableExists(sTable) Then oConn.ExecuteNonQuery("DROP TABLE [" & sTable & "]")
    End Sub
End Class
