Imports System.Runtime.InteropServices

''' <summary>
''' The constructors the voting engine's GA block uses, the gene count of the _GAGenes table, and
''' the changes to the set of inputs (genes): adding and removing inputs and moving an input to
''' the other side. The rules tables keep their rules; their gene columns follow the new set, a
''' new gene starting as "don't care" (-1).
''' </summary>
Partial Public Class CGeneticAlgorithm

    Public Sub New()
    End Sub

    ''' <summary>
    ''' A GA named sUniqueID (the prefix of its tables) in the strategy database sPath, with
    ''' nGenes inputs and the default settings.
    ''' </summary>
    Public Sub New(ByVal sUniqueID As String, ByVal nGenes As Integer, ByVal sPath As String)
        msName = sUniqueID
        msPath = sPath
        mnNumGenes = CShort(nGenes)
        InitializeSettings(True, nGenes)
    End Sub

    ''' <summary>
    ''' Counts the inputs of the _GAGenes table that serve the long side (bLong), the short side
    ''' (bShort) or either (both True); an input for both sides counts on each.
    ''' </summary>
    Public Function GetNumGenes(ByVal oConn As CADOConnection, ByVal bLong As Boolean, ByVal bShort As Boolean) As Integer
        Dim nCount As Integer
        Dim nSignal As enuAISignalType

        If Not oConn.TableExists(msName & GENES_TABLE) Then Return 0
        Using oRS As System.Data.Common.DbDataReader = oConn.GetDataReader("SELECT [Signal] FROM [" & SQLFixup(msName & GENES_TABLE) & "]")
            While oRS.Read()
                nSignal = CType(CInt(oRS("Signal")), enuAISignalType)
                If (bLong AndAlso bShort) OrElse _
                   (bLong AndAlso nSignal <> enuAISignalType.enuShort) OrElse _
                   (bShort AndAlso nSignal <> enuAISignalType.enuLong) Then
                    nCount += 1
                End If
            End While
        End Using
        Return nCount
    End Function

    ''' <summary>As GetNumGenes on a connection of its own to the strategy database.</summary>
    Public Function GetNumGenes(ByVal bLong As Boolean, ByVal bShort As Boolean) As Integer
        Using oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
            oConn.Open()
            GetNumGenes = GetNumGenes(oConn, bLong, bShort)
            oConn.Close()
        End Using
    End Function

    ''' <summary>
    ''' Adds colNewInputs as new genes and removes the genes listed (by their gene number on
    ''' each side, as GetGeneMapping numbers them) in colRemoveLong and colRemoveShort. An input
    ''' removed from one side only stays for the other. A new input takes nSignal, or, when that
    ''' is enuNone, the side it was tracked for; nTimeframe and nTolerance of -1 leave 0.
    ''' </summary>
    Public Sub ReplaceInputs(ByVal colNewInputs As SortedList(Of String, CInputTracking), _
                             ByVal oSystem As Object, _
                             ByVal nTimeframe As Integer, _
                             ByVal nTolerance As Integer, _
                             ByVal nSignal As enuAISignalType, _
                             ByVal colRemoveLong As SortedList(Of Integer, Integer), _
                             ByVal colRemoveShort As SortedList(Of Integer, Integer), _
                             ByVal dDate As Date)
        Dim sNativeStack As String = String.Empty
        Try
            Using oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
                oConn.Open()
                If Not oConn.TableExists(msName & GENES_TABLE) Then CreateGAGenesTable(oConn, msName, GENES_TABLE, True)

                Dim colOldLong As SortedList(Of Integer, Integer) = GetGeneMapping(oConn, True)
                Dim colOldShort As SortedList(Of Integer, Integer) = GetGeneMapping(oConn, False)
                Dim sSelect As String = "SELECT * FROM [" & SQLFixup(msName & GENES_TABLE) & "]"
                Dim dtGenes As DataTable = oConn.GetDataTable(sSelect, msName & GENES_TABLE)
                Dim nNextNumber As Integer = 1

                For Each oRow As DataRow In dtGenes.Rows
                    Dim nNumber As Integer = CInt(oRow("Number"))
                    nNextNumber = Math.Max(nNextNumber, nNumber + 1)
                    Dim bOffLong As Boolean = colOldLong.ContainsKey(nNumber) AndAlso colRemoveLong IsNot Nothing AndAlso colRemoveLong.ContainsKey(colOldLong(nNumber))
                    Dim bOffShort As Boolean = colOldShort.ContainsKey(nNumber) AndAlso colRemoveShort IsNot Nothing AndAlso colRemoveShort.ContainsKey(colOldShort(nNumber))
                    Dim bLong As Boolean = colOldLong.ContainsKey(nNumber) AndAlso Not bOffLong
                    Dim bShort As Boolean = colOldShort.ContainsKey(nNumber) AndAlso Not bOffShort
                    If Not bLong AndAlso Not bShort Then
                        oRow.Delete()
                    ElseIf bOffLong OrElse bOffShort Then
                        oRow("Signal") = CInt(If(bLong, enuAISignalType.enuLong, enuAISignalType.enuShort))
                    End If
                Next

                For Each oInput As CInputTracking In colNewInputs.Values
                    Dim oRow As DataRow = dtGenes.NewRow()
                    For Each oColumn As DataColumn In dtGenes.Columns
                        If oColumn.DataType Is GetType(String) Then
                            oRow(oColumn) = ""
                        ElseIf oColumn.DataType Is GetType(Boolean) Then
                            oRow(oColumn) = False
                        ElseIf oColumn.DataType IsNot GetType(Date) Then
                            oRow(oColumn) = 0
                        End If
                    Next
                    oRow("Number") = nNextNumber
                    oRow("Measurement") = If(oInput.msInput, "")
                    oRow("Symbol") = If(oInput.msInputSymbol, "")
                    oRow("Timeframe") = If(nTimeframe = -1, 0, nTimeframe)
                    oRow("Tolerance") = If(nTolerance = -1, 0, nTolerance)
                    oRow("Type") = CInt(oInput.mnInputType)
                    Dim nGeneSignal As enuAISignalType = nSignal
                    If nGeneSignal = enuAISignalType.enuNone Then nGeneSignal = oInput.mnSignal
                    If nGeneSignal = enuAISignalType.enuNone Then nGeneSignal = If(oInput.mbLong, enuAISignalType.enuLong, enuAISignalType.enuShort)
                    ' The table's queries read 0 as an input of both sides, 1 long and 2 short.
                    oRow("Signal") = If(nGeneSignal = enuAISignalType.enuBoth, 0, CInt(nGeneSignal))
                    If dtGenes.Columns.Contains("FDFormula") Then oRow("FDFormula") = If(oInput.msInputCondition, "")
                    dtGenes.Rows.Add(oRow)
                    nNextNumber += 1
                Next

                oConn.Update(dtGenes, sSelect)
                UpdateGeneColumns(oConn, colOldLong, colOldShort)
                oConn.Close()
            End Using
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    ''' <summary>
    ''' Moves input nInput (its Number in _GAGenes) from signal nSignalOld to nSignalNew: it
    ''' leaves the rules of a side it no longer serves and joins those of a side it now serves.
    ''' </summary>
    Public Sub ChangeGeneSignal(ByVal nInput As Integer, ByVal tInput As TypeInput, ByVal nSignalOld As enuAISignalType, ByVal nSignalNew As enuAISignalType, ByVal dDate As Date)
        Dim sNativeStack As String = String.Empty
        Try
            Using oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
                oConn.Open()
                Dim colOldLong As SortedList(Of Integer, Integer) = GetGeneMapping(oConn, True)
                Dim colOldShort As SortedList(Of Integer, Integer) = GetGeneMapping(oConn, False)

                Using oCmd As System.Data.Common.DbCommand = oConn.Connection.CreateCommand()
                    oCmd.CommandText = "UPDATE [" & SQLFixup(msName & GENES_TABLE) & "] SET [Signal]=? WHERE [Number]=?"
                    AddParameter(oCmd, If(nSignalNew = enuAISignalType.enuBoth, 0, CInt(nSignalNew)))
                    AddParameter(oCmd, nInput)
                    oCmd.ExecuteNonQuery()
                End Using

                UpdateGeneColumns(oConn, colOldLong, colOldShort)
                oConn.Close()
            End Using
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    Private Shared Sub AddParameter(ByVal oCmd As System.Data.Common.DbCommand, ByVal oValue As Object)
        Dim oParameter As System.Data.Common.DbParameter = oCmd.CreateParameter()
        oParameter.Value = oValue
        oCmd.Parameters.Add(oParameter)
    End Sub

    ''' <summary>
    ''' After the _GAGenes table changed: the gene count is saved, and each side's rules table is
    ''' rebuilt for its new genes, every rule keeping its value for the genes that stay.
    ''' </summary>
    Private Sub UpdateGeneColumns(ByVal oConn As CADOConnection, ByVal colOldLong As SortedList(Of Integer, Integer), ByVal colOldShort As SortedList(Of Integer, Integer))
        mnNumGenes = CShort(GetNumGenes(oConn, True, True))
        Using oIni As New CIni(msPath, msName)
            oIni.SaveData("GASettings", "NoOfGenes", CInt(mnNumGenes))
        End Using
        RemapRulesTable(oConn, True, colOldLong, GetGeneMapping(oConn, True))
        RemapRulesTable(oConn, False, colOldShort, GetGeneMapping(oConn, False))
    End Sub

    Private Sub RemapRulesTable(ByVal oConn As CADOConnection, ByVal bLong As Boolean, ByVal colOld As SortedList(Of Integer, Integer), ByVal colNew As SortedList(Of Integer, Integer))
        Dim sTable As String = msName & If(bLong, LONG_RULES_TABLE, SHORT_RULES_TABLE)
        If Not oConn.TableExists(sTable) Then Exit Sub

        Dim sSelect As String = "SELECT * FROM [" & SQLFixup(sTable) & "]"
        Dim dtOld As DataTable = oConn.GetDataTable(sSelect, sTable)

        CreateRulesTable(bLong, colNew.Count, True)

        Dim asColumns As New List(Of String)
        For Each oColumn As DataColumn In dtOld.Columns
            If Not oColumn.ColumnName.StartsWith("Gene") Then asColumns.Add(oColumn.ColumnName)
        Next
        Dim sInsert As String = "INSERT INTO [" & SQLFixup(sTable) & "] ([" & String.Join("], [", asColumns) & "]"
        For nGene As Integer = 1 To colNew.Count
            sInsert &= ", [Gene" & nGene & "]"
        Next
        sInsert &= ") VALUES (" & String.Join(", ", Enumerable.Repeat("?", asColumns.Count + colNew.Count)) & ")"

        Dim colKept As New HashSet(Of String)
        For Each oOld As DataRow In dtOld.Rows
            Dim nActive As Integer = 0
            Dim anGenes(colNew.Count - 1) As Integer
            For Each nNumber As Integer In colNew.Keys
                Dim nValue As Integer = -1
                If colOld.ContainsKey(nNumber) AndAlso dtOld.Columns.Contains("Gene" & colOld(nNumber)) Then
                    nValue = CInt(oOld("Gene" & colOld(nNumber)))
                End If
                anGenes(colNew(nNumber) - 1) = nValue
                If nValue <> -1 Then nActive += 1
            Next
            ' Rules that the remap makes equal (on one date in dynamic mode) are kept once, the first of them.
            If Not colKept.Add(If(mbDynamic, CStr(oOld("Date")) & ":", "") & String.Join(",", anGenes)) Then Continue For
            Using oCmd As System.Data.Common.DbCommand = oConn.Connection.CreateCommand()
                oCmd.CommandText = sInsert
                For Each sColumn As String In asColumns
                    AddParameter(oCmd, If(sColumn = "NumActiveGenes", nActive, oOld(sColumn)))
                Next
                For Each nValue As Integer In anGenes
                    AddParameter(oCmd, nValue)
                Next
                oCmd.ExecuteNonQuery()
            End Using
        Next
    End Sub

End Class
