' Tracks which scan lists are dynamic and caches the symbols each dynamic scan produced, read from
' the DynamicScanSymbols table. GetDynamicScansSymbols picks either one list or every dynamic
' list, builds a quoted id string, and asks LoadDynamicScanSymbols for a CDynamicScanSymbols. That
' method returns the cached object, or builds one, and reloads it when the stored last-run date of
' the first list differs from the cached LastRun. The two Contains methods answer membership
' questions on top of this. SetDynamicScan writes the dynamic flags, and the cleanup methods empty
' the caches, and optionally the table, so that the next lookup reads from the database again.
Imports System.ServiceModel
Imports System.Text
Imports EldeLin

Partial Public Class CProfile

#Region "Dynamic Scan Symbols"
    ' Returns true if dynamic scan
    Public Function GetDynamicScansSymbols(ByVal sListId As String, ByVal bThisListOnly As Boolean, ByRef oDynamicScansSymbols As CDynamicScanSymbols) As Boolean
        ' With bThisListOnly the cache key is the single quoted id, e.g. "'L1'"; otherwise every
        ' list that IsDynamicScan accepts is joined, e.g. "'L1','L2'", and that whole string
        ' becomes the key. When no dynamic list is found, oDynamicScansSymbols is left unchanged,
        ' so callers must check the return value before using it.
        Const PROCEDURE As String = "CProfile.GetDynamicScansSymbols"

        Dim bDynamicScan As Boolean
        Dim sNativeTrace As String = String.Empty
        Try
            If bThisListOnly = True Then

                bDynamicScan = IsDynamicScan(sListId)

                If bDynamicScan Then
                    oDynamicScansSymbols = LoadDynamicScanSymbols(New List(Of String)({sListId}), "'" & modDBUtils.SQLFixup(sListId) & "'")
                    If oDynamicScansSymbols Is Nothing Then
                        Return False
                    End If
                End If
            Else
                ' Get all the DynamicScanSymbols from cache/database on all DynamicScan lanrafen lists
                Dim sbListsCSV As New StringBuilder
                Dim lstListsCSV As New List(Of String)

                For Each oScanList As ILanraFenList In goLanraFen.GetLanraFenLists(True)
                    If IsDynamicScan(oScanList.Id) Then
                        bDynamicScan = True
                        lstListsCSV.Add(oScanList.Id)
                        sbListsCSV.Append("'" & modDBUtils.SQLFixup(oScanList.Id) & "',")
                    End If
                Next

                If bDynamicScan Then
                    ' Removes the comma appended after the last id, e.g. "'L1','L2'," becomes
                    ' "'L1','L2'"; this runs only when at least one id was appended, so the
                    ' builder is never empty here.
                    sbListsCSV.Remove(sbListsCSV.Length - 1, 1)

                    oDynamicScansSymbols = LoadDynamicScanSymbols(lstListsCSV, sbListsCSV.ToString)
                    If oDynamicScansSymbols Is Nothing Then
                        Return False
                    End If
                End If
            End If

            Return bDynamicScan

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeTrace)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeTrace, False)
        End Try
    End Function
    ''' <summary>
    ''' Nothing writes nothing; an empty string rewrites the flag for every qualifying list; any
    ''' other value writes just that list's flag. Switching a scan off also resets its stored run
    ''' date and drops a cache entry stored under that id.
    ''' </summary>
    Public Sub SetDynamicScan(ByVal sProfileScanId As String, ByVal bDynamic As Boolean)
        Const PROCEDURE As String = "CProfile.SetDynamicScan"

        Dim sNativeTrace As String = String.Empty
        Try
            If sProfileScanId Is Nothing Then
                ' Do not set anything if List is nothing
            ElseIf sProfileScanId = String.Empty Then
                ' Deleting the section first means lists that no longer pass the test below keep
                ' no old flag.
                moIni.DeleteSection("DynamicScans")
                For Each oScanList As ILanraFenList In goLanraFen.GetLanraFenLists(True)
                    ' AndAlso binds tighter than OrElse, so this reads (pure technical and not
                    ' static, OmniVest or industry group) OrElse custom group OrElse pair trader;
                    ' a custom-group or pair-trader list qualifies whatever its other flags are.
                    If oScanList.IsPureTechnical AndAlso
                       Not oScanList.IsStatic AndAlso
                       Not oScanList.IsOmniVest AndAlso
                       Not oScanList.IsIndustryGroup OrElse
                       oScanList.IsCustomGroup OrElse oScanList.IsPairTrader Then
                        moIni.SaveData("DynamicScans", oScanList.Id, bDynamic)
                        If bDynamic = False Then
                            ' Overwrites the last-run date with a fixed value, so a cached set
                            ' whose LastRun differs is reloaded on its next lookup.
                            moIni.SaveData("DynamicScan", oScanList.Id & "_LastRunDate", #1/1/1990#)
                            If mcolDynamicScanSymbols.ContainsKey(oScanList.Id) Then
                                mcolDynamicScanSymbols.Remove(oScanList.Id)
                            End If
                        End If
                    End If
                Next
            Else
                moIni.SaveData("DynamicScans", sProfileScanId, bDynamic)
                If bDynamic = False Then
                    moIni.SaveData("DynamicScan", sProfileScanId & "_LastRunDate", #1/1/1990#)
                    If mcolDynamicScanSymbols.ContainsKey(sProfileScanId) Then
                        mcolDynamicScanSymbols.Remove(sProfileScanId)
                    End If
                End If
            End If

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeTrace)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeTrace, False)
        End Try
    End Sub
    ''' <summary>
    ''' An empty id list yields Nothing. Freshness is judged only by the first list's date: for the
    ''' key "'L1','L2'", a change to L1's run date triggers a reload, but a change to L2's alone
    ''' does not. A new entry is added to the cache only after LoadSymbols succeeds, because
    ''' LoadSymbols rethrows on failure.
    ''' </summary>
    Private Function LoadDynamicScanSymbols(ByVal colLists As List(Of String), ByVal sListsCSV As String) As CDynamicScanSymbols
        If colLists.Count = 0 Then
            Return Nothing
        End If

        Dim oDynamicScanSymbols As CDynamicScanSymbols
        If Not mcolDynamicScanSymbols.TryGetValue(sListsCSV, oDynamicScanSymbols) Then
            oDynamicScanSymbols = New CDynamicScanSymbols(sListsCSV)
            oDynamicScanSymbols.LastRun = Me.DynamicScanLastRunDate((If(colLists.Count > 0, colLists(0), String.Empty)))
            oDynamicScanSymbols.LoadSymbols(goGlobals.gdbProfile)   ' Load lists.
            mcolDynamicScanSymbols.Add(sListsCSV, oDynamicScanSymbols)
        Else
            Dim dNewDyanmicScanDate As Date = Me.DynamicScanLastRunDate((If(colLists.Count > 0, colLists(0), String.Empty)))
            ' LastRun is updated only after the reload, so if LoadSymbols throws, the old date
            ' stays in place and the next call tries the reload again.
            If oDynamicScanSymbols.LastRun <> dNewDyanmicScanDate Then
                oDynamicScanSymbols.LoadSymbols(goGlobals.gdbProfile)    ' Reload lists
                oDynamicScanSymbols.LastRun = dNewDyanmicScanDate
            End If
        End If

        Return oDynamicScanSymbols
    End Function

    ''' <summary>
    ''' Empties both the dynamic and the static symbol caches entirely, so every later lookup
    ''' rebuilds its entry from the database.
    ''' </summary>
    Public Sub CleanupDynamicScanCache(ByVal sProfileScan As String)
        Const PROCEDURE As String = "CProfile.CleanupDynamicScanCache"
        Dim sNativeTrace As String = String.Empty
        Try
            mcolDynamicScanSymbols.Clear()
            mcolStaticScansSymbols.Clear()
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeTrace)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeTrace, False)
        End Try
    End Sub

    ''' <summary>
    ''' The cache is cleared before the rows are deleted, so no cached set outlives its data. An
    ''' empty sProfileScan deletes every row, while any other value deletes only rows whose List
    ''' equals it. dbFailOnError makes DAO roll back and raise an error instead of applying part of
    ''' the delete.
    ''' </summary>
    Public Sub CleanupDynamicScanData(ByVal sProfileScan As String)
        Const PROCEDURE As String = "CProfile.CleanupDynamicScanData"

        Dim sSQL As String
        Dim sNativeTrace As String = String.Empty
        Try
            Call CleanupDynamicScanCache(sProfileScan)

            If sProfileScan = String.Empty Then
                sSQL = "DELETE FROM [DynamicScanSymbols]" ' For all
                goGlobals.gdbProfile.Execute(sSQL, dao.RecordsetOptionEnum.dbFailOnError)
            Else
                sSQL = "DELETE FROM [DynamicScanSymbols] WHERE [List]='" & modDBUtils.SQLFixup(sProfileScan) & "'"
                goGlobals.gdbProfile.Execute(sSQL, dao.RecordsetOptionEnum.dbFailOnError)
            End If
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeTrace)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeTrace, False)
        End Try
    End Sub

    ''' <summary>
    ''' mbTODOListOnAllLists chooses between merging every dynamic list and checking only
    ''' sProfileScan. The result is False when no dynamic list applies, and the match ignores case
    ''' because of the Symbols comparer.
    ''' </summary>
    Public Function ContainsDynamicScanSymbol(ByVal sProfileScan As String, ByVal sSymbol As String) As Boolean
        Const PROCEDURE As String = "CProfile.ContainsDynamicScanSymbol"

        Dim sNativeTrace As String = String.Empty
        Dim dynamicScanSymbols As CProfile.CDynamicScanSymbols
        Try
            If Not GetDynamicScansSymbols(sProfileScan, Not mbTODOListOnAllLists, dynamicScanSymbols) Then
                Return False
            End If
            Return dynamicScanSymbols.Symbols.Contains(sSymbol)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeTrace)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeTrace, False)
        End Try
    End Function

    ''' <summary>
    ''' dDate.Date drops the time of day, so a call at 10:30 finds rows keyed at midnight of that
    ''' day; an unknown day returns False.
    ''' </summary>
    Public Function ContainsDynamicScanSymbolOnDate(ByVal sProfileScan As String, ByVal dDate As Date, ByVal sSymbol As String) As Boolean
        Const PROCEDURE As String = "CProfile.ContainsDynamicScanSymbolOnDate"
        Dim sNativeTrace As String = String.Empty
        Dim dynamicScanSymbols As CProfile.CDynamicScanSymbols
        Dim setSymbols As HashSet(Of String)
        Try
            If Not GetDynamicScansSymbols(sProfileScan, Not mbTODOListOnAllLists, dynamicScanSymbols) Then
                Return False
            End If
            If Not dynamicScanSymbols.SymbolsByDate.TryGetValue(dDate.Date, setSymbols) Then
                Return False
            End If
            Return setSymbols.Contains(sSymbol)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeTrace)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeTrace, False)
        End Try
        ' Reached only after a caught error has been logged.
        Return False
    End Function
    Partial Public Class CDynamicScanSymbols
        ''' <summary>
        ''' The quoted, comma-separated list ids whose symbols LoadSymbols reads.
        ''' </summary>
        Public ReadOnly ListsCSV As String
        ''' <summary>
        ''' The scan run date the loaded symbols belong to.
        ''' </summary>
        Public LastRun As Date
        ''' <summary>
        ''' The union of symbols across all dates, compared by current culture while ignoring case,
        ''' so "abc" and "ABC" count as one entry.
        ''' </summary>
        Public ReadOnly Symbols As New HashSet(Of String)(StringComparer.CurrentCultureIgnoreCase)
        ''' <summary>
        ''' The outer keys use the default Date equality, which includes the time of day; each inner
        ''' set ignores case just like Symbols.
        ''' </summary>
        Public ReadOnly SymbolsByDate As New Dictionary(Of Date, HashSet(Of String))

        Public Sub New(ByVal sListsCSV As String)
            ListsCSV = sListsCSV
        End Sub

        ''' <summary>
        ''' Both collections are cleared first, so a reload replaces the earlier contents instead of
        ''' merging into them. Rows from every list in ListsCSV are grouped by date; for example,
        ''' rows (AAA,d1), (BBB,d1) and (AAA,d2) give {d1:{AAA,BBB}, d2:{AAA}} and the union
        ''' {AAA,BBB}.
        ''' </summary>
        Public Sub LoadSymbols(ByVal dbProfile As dao.Database)
            Const PROCEDURE As String = "CDynamicScanSymbols.LoadSymbols"

            Dim sSQL As String
            Dim rc As dao.Recordset
            Dim sSymbol As String
            Dim dDate As Date
            Dim sNativeTrace As String = String.Empty

            Try
                SymbolsByDate.Clear()
                Symbols.Clear()

                sSQL = "SELECT [Symbol],[Date] FROM [DynamicScanSymbols]" &
                       " WHERE [List] IN ({0})"

                rc = dbProfile.OpenRecordset(String.Format(sSQL, ListsCSV))
                Try
                    Do While Not rc.EOF
                        Dim setSymbolsByDate As HashSet(Of String)

                        dDate = rc("Date").Value

                        If Not SymbolsByDate.TryGetValue(dDate, setSymbolsByDate) Then
                            setSymbolsByDate = New HashSet(Of String)(StringComparer.CurrentCultureIgnoreCase)
                            SymbolsByDate.Add(dDate, setSymbolsByDate)
                        End If

                        sSymbol = rc("Symbol").Value

                        setSymbolsByDate.Add(sSymbol)

                        If Not (Symbols.Contains(sSymbol)) Then
                            Symbols.Add(sSymbol)
                        End If

                        rc.MoveNext()
                    Loop
                Finally
                    ' Closes the recordset whether the loop ends normally or throws.
                    rc.Close()
                End Try

            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeTrace)
                Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeTrace, False)
                ' Rethrowing after logging lets LoadDynamicScanSymbols skip caching the entry or
                ' updating LastRun when the load fails.
                Throw
            End Try
        End Sub


    End Class

#End Region


End Class
