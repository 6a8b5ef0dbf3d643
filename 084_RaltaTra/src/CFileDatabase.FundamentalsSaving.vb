' Writes pipe-delimited text files of fundamentals, fundamentals history, subscriptions, industry
' groups, lists, folders and criteria, and passes saved lists, folders, criteria and industry
' group files to the client symbols database for import. Every Save routine follows one sequence:
' make sure the folder exists, write a header and rows into a temporary file next to the target,
' lock the target exclusively, delete it, close the writer and rename the temporary file onto the
' target name. A Finally block then closes the writer, removes any leftover temporary file and
' unlocks the target. Row writers build each line field by field with SaveFundamentalsInfoField
' and write it with SaveFundamentalsRecord. UpdateFundamentalsUpdateTable queries the server,
' hands the rows to SaveFundamentals and logs the update; the LoadHistory overloads read bar files
' and can adjust them.
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.IO
Imports Microsoft.Win32
Imports EldeLin
Imports EldeLin.modLocalize
Imports OSUtility
Imports OSUtility.modDBUtils

Partial Public Class CFileDatabase
    Inherits COmniDatabase

#Region "Fundamentals saving"
    ''' <summary>
    ''' Writes a version line, then the table info line for generic files only, then one line
    ''' describing every column as Name:TypeCode[:Length]. The first field is always a synthetic
    ''' "Operation" string of length 1, so readers see one more field than the table has columns.
    ''' Example: columns Symbol (String, MaxLength 16) and Price (Double) give
    ''' "Operation:S:1|Symbol:S:16|Price:N:" once the trailing separator is removed.
    ''' </summary>
    Public Sub SaveDataTableHeader(ByVal bGenericFile As Boolean, ByVal sTableInfo As String, ByVal oWriter As StreamWriter, ByVal dccColumns As DataColumnCollection)
        ' Saving header information
        oWriter.WriteLine("Version=" & IIf(bGenericFile, "2010.1", "2005.1"))
        If bGenericFile Then
            oWriter.WriteLine(sTableInfo)
        End If

        ' Create List field string 
        Dim sFieldNamesString As String = "Operation:S:1|"
        For Each dcColumn As DataColumn In dccColumns
            sFieldNamesString &= dcColumn.ColumnName
            Select Case True
                Case dcColumn.DataType.Equals(GetType(Boolean))
                    sFieldNamesString &= ":B:"
                Case dcColumn.DataType.Equals(GetType(DateTime))
                    sFieldNamesString &= ":D:"
                Case dcColumn.DataType.Equals(GetType(String))
                    sFieldNamesString &= ":S:" & dcColumn.MaxLength.ToString
                Case dcColumn.DataType.Equals(GetType(Long))
                    sFieldNamesString &= ":N:"
                Case dcColumn.DataType.Equals(GetType(Integer))
                    sFieldNamesString &= ":I:"
                Case dcColumn.DataType.Equals(GetType(Short))
                    sFieldNamesString &= ":I:"
                Case dcColumn.DataType.Equals(GetType(Single))
                    sFieldNamesString &= ":F:"
                Case dcColumn.DataType.Equals(GetType(Decimal))
                    sFieldNamesString &= ":F:"
                Case dcColumn.DataType.Equals(GetType(Double))
                    sFieldNamesString &= ":N:"
                ' Any column type outside the listed ones aborts the whole header with a localized
                ' error, so a table must be narrowed to these types before saving.
                Case dcColumn.DataType.Equals(GetType(DBNull))
                    Throw New ApplicationException(TL("Data type not handled[%1]", dcColumn.DataType.ToString))
                Case Else
                    Throw New ApplicationException(TL("Data type not handled[%1]", dcColumn.DataType.ToString))
            End Select
            sFieldNamesString &= "|"
        Next

        ' Remove last field separator
        sFieldNamesString = sFieldNamesString.Substring(0, sFieldNamesString.Length - 1)

        ' Write header string
        oWriter.WriteLine(sFieldNamesString)
    End Sub

    ''' <summary>
    ''' Writes data rows for fundamentals or subscriptions. With bSaveAll, every row is written with
    ''' all of its columns. Without it, a row is written only when its trimmed first key differs
    ''' from the previous row's. The line starts with that key, followed by the columns that come
    ''' after the key columns. Only consecutive duplicates are suppressed, so the rows must already
    ''' be grouped by key. Example: rows keyed A, A, B, A produce three lines, for A, B and A again.
    ''' </summary>
    Public Sub SaveInitialFundamentals(ByVal dtFunRows As DataTable, ByVal asKeys() As String, bSaveAll As Boolean, ByVal oWriter As StreamWriter)
        Dim sMGTicker As String
        Dim sCurrMGTicker As String = String.Empty

        For Each drNewRow As DataRow In dtFunRows.Rows
            Dim sData As String = String.Empty
            sMGTicker = CStr(drNewRow(asKeys(0))).Trim

            ' sCurrMGTicker starts empty, so the first row always passes this test unless its key
            ' trims to an empty string.
            If bSaveAll OrElse sCurrMGTicker.CompareTo(sMGTicker) <> 0 Then
                ' Save User Key if not empty
                If Not bSaveAll Then
                    CFileDatabase.SaveFundamentalsInfoField(sMGTicker, sData)
                End If

                ' Save data fields
                Dim nTemp As Integer = If(bSaveAll, 0, asKeys.Length)
                For i As Integer = nTemp To dtFunRows.Columns.Count - 1
                    ' Only writable columns go through CheckEmptyStringField before they are
                    ' written. Read-only columns are written exactly as stored.
                    If Not dtFunRows.Columns(i).ReadOnly Then CheckEmptyStringField(dtFunRows.Columns(i), drNewRow(i))
                    CFileDatabase.SaveFundamentalsInfoField(drNewRow(i), sData)
                Next

                ' Save record
                CFileDatabase.SaveFundamentalsRecord(oWriter, sData)        ' Save client fields
                ' The key is remembered only after a row is written. The next row is therefore
                ' compared with the last key that produced output.
                sCurrMGTicker = sMGTicker
            End If
        Next
    End Sub

    ''' <summary>
    ''' Writes every row and every column in column order, with no key field and no duplicate
    ''' filtering. It is paired with the generic header from SaveDataTableHeader, so field positions
    ''' follow the header after its leading Operation field.
    ''' </summary>
    Public Sub SaveDataTableRecords(ByVal dtTable As DataTable, ByVal oWriter As StreamWriter)
        Dim sData As String
        For Each drNewRow As DataRow In dtTable.Rows
            ' Save data fields
            sData = String.Empty
            For i As Integer = 0 To dtTable.Columns.Count - 1
                CFileDatabase.SaveFundamentalsInfoField(drNewRow(i), sData)
            Next

            ' Save record
            CFileDatabase.SaveFundamentalsRecord(oWriter, sData)        ' Save client fields
        Next
    End Sub

    ''' <summary>
    ''' Treats consecutive rows with the same MGTICKER as a pair: the earlier row of the pair (held
    ''' in dbDBRow) is compared column by column with the later one (drCurrRow). A line is written
    ''' only if at least one column differs or is forced. Changed columns carry the earlier row's
    ''' value; unchanged columns leave an empty field, so the line keeps its column positions.
    ''' </summary>
    Public Sub SaveChangedFundamentals_NotUsed(ByVal dtFunRows As DataTable, ByVal oWriter As StreamWriter, ByVal asForceColumnUpdate As String(), ByVal nForceSymbolType As enuSymbolType)
        ' This function saves as changed only the records where there is at least one changed field
        Dim bNewRecord As Boolean = False
        Dim bFieldChanged As Boolean = False
        Dim i As Integer
        Dim sData As String
        Dim sCurrMGTicker As String = String.Empty
        Dim sMGTicker As String
        Dim vCurrValue As Object
        Dim vDBValue As Object
        Dim drCurrRow As DataRow
        Dim dbDBRow As DataRow = Nothing
        Dim sCurrColumn As String
        ' A ticker that appears only once never starts a comparison, and after a pair is handled
        ' bNewRecord is cleared. A third row for the same ticker is therefore ignored until a
        ' different ticker sets bNewRecord again.
        Dim nCurrSymbolType As enuSymbolType

        For Each drCurrRow In dtFunRows.Rows
            sData = String.Empty
            ' Save User Key if not empty
            sMGTicker = CStr(drCurrRow("MGTICKER"))
            ' The symbol type of each row is derived from its ticker. ForceUpdate uses it to
            ' decide whether a forced column list applies to this row.
            nCurrSymbolType = IIf(IsMGSymbol(sMGTicker), enuSymbolType.enuSymbolTypeFund, enuSymbolType.enuSymbolTypeStock)
            If sCurrMGTicker.CompareTo(sMGTicker) = 0 And bNewRecord = True Then
                bFieldChanged = False
                bNewRecord = False
                ' The key written first is taken from the earlier row of the pair, the same row
                ' that supplies all changed values.
                SaveFundamentalsInfoField(dbDBRow.Item(masFundamentalKey(0)), sData)
                ' Save fields
                For i = masFundamentalKey.Length To dtFunRows.Columns.Count - 1
                    sCurrColumn = dtFunRows.Columns(i).ColumnName.ToUpper
                    vCurrValue = drCurrRow(i)
                    vDBValue = dbDBRow(i)
                    If ForceUpdate(sCurrColumn, nCurrSymbolType, asForceColumnUpdate, nForceSymbolType) OrElse _
                            AreDifferentDBValues(vDBValue, vCurrValue) Then     ' Modified
                        ' AndAlso binds tighter than OrElse, so a change counts unless the earlier
                        ' value is DBNull and the column is NAME or EXCHANGE. For those two
                        ' columns a null earlier value is never written, even when the change is
                        ' forced.
                        If Not IsDBNull(vDBValue) OrElse sCurrColumn <> "NAME" AndAlso sCurrColumn <> "EXCHANGE" Then
                            bFieldChanged = True
                            ' Null fields cannot be modified by the client. Convert DBNull to Default Value i.e. the default value for which assignment does not represent a change for the record
                            ConvertNullToDefaultValue(dbDBRow(i), dtFunRows.Columns(i))

                            If Not dtFunRows.Columns(i).ReadOnly Then CheckEmptyStringField(dtFunRows.Columns(i), dbDBRow(i))
                            SaveFundamentalsInfoField(dbDBRow.Item(i), sData)
                            ' Continue For skips the separator below. The separator is appended
                            ' only for unchanged columns, which keeps them as empty positions.
                            Continue For
                        End If
                    End If
                    sData &= "|"
                Next

                ' Save record
                If bFieldChanged Then SaveFundamentalsRecord(oWriter, sData)
            Else
                If sCurrMGTicker.CompareTo(sMGTicker) <> 0 Then
                    bNewRecord = True
                End If
            End If

            ' The current row becomes the comparison base for the next iteration, whatever branch
            ' was taken.
            sCurrMGTicker = CStr(drCurrRow("MGTICKER"))
            dbDBRow = drCurrRow
        Next
    End Sub

    ''' <summary>
    ''' Returns True only when the column name is in the forced list and the row's symbol type
    ''' matches the forced type; a forced type of -1 matches every type. Example: a forced type of
    ''' Stock with a list containing "NAME" forces NAME on stock rows only, never on fund rows. The
    ''' lookup with Array.IndexOf is exact and case-sensitive, so the list entries must match the
    ''' upper-cased column names.
    ''' </summary>
    Private Function ForceUpdate(ByVal sCurrFieldName As String, ByVal nCurrSymbolType As enuSymbolType, _
                                    ByVal asForceColumnUpdate() As String, ByVal nForceSymbolType As enuSymbolType) As Boolean
        If nForceSymbolType = -1 OrElse nForceSymbolType = nCurrSymbolType Then
            Return Array.IndexOf(asForceColumnUpdate, sCurrFieldName) >= 0
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Builds the column list from FundamentalReferences and reads fundamentals posted on the
    ''' update date, or also on the last update date for an incremental run. The rows are written
    ''' through SaveFundamentals as a US stock file, and the update is then logged in
    ''' FundamentalUpdates. Rows whose MGStockNumberIndustryID starts with IDX are always excluded.
    ''' </summary>
    Public Sub UpdateFundamentalsUpdateTable(ByVal dUpdateDate As DateTime, ByVal dLastUpdate As DateTime, ByVal bCompleteData As Boolean, _
                                             ByVal oServerDB As OSUtility.CADOConnection, ByVal asForcedUpdateColumn As String(), ByVal nForceSymbolType As enuSymbolType)
        Dim asAllTransactionKeys As String()
        Dim sWhereClause As String
        Dim sTSQL As String, sFilterList As String
        Dim oTempDT As DataTable
        Dim anKeyOrdinals(0) As Integer

        ' Create list of fields to read
        asAllTransactionKeys = New String() {"Fundamentals", "[Key Used by Financial Databases]"}

        Dim sEntity As String = "Fundamentals"
        sFilterList = String.Format("SELECT [Dalriza Fundamental Indicator] FROM [FundamentalReferences] ")
        Dim dtFunsTable As DataTable = oServerDB.GetDataTable(sFilterList, "FundamentalReferences")
        ' With no reference rows there are no columns to select, so nothing is read, written or
        ' logged in FundamentalUpdates.
        If dtFunsTable.Rows.Count = 0 Then
            LogMsg("UpdateFundamentalsUpdateTable", TL("No transaction records found for FundamentalReferences."))
            Exit Sub
        End If
        sFilterList = String.Empty
        ' sFilterList is cleared first because BuildSQLColumnList fills it as a ByRef output. It
        ' receives the column list that the SELECT uses.
        BuildSQLColumnList(dtFunsTable.Rows, anKeyOrdinals, masFundamentalKey, False, sFilterList)

        ' Build the SQL command for reading [Fundamentals]
        If bCompleteData Then
            ' Recreate all
            sWhereClause = "(DatePosted = '" & CStr(dUpdateDate) & "')"            'The where clause to use the date posted and the update date.
            sWhereClause &= " AND (MGStockNumberIndustryID NOT LIKE 'IDX%')"
            ' A complete run reads only rows posted on dUpdateDate, sorted by descending ticker.
            BuildOrderSelectQuery(asAllTransactionKeys, sFilterList, String.Empty, sWhereClause, "MGTicker DESC", sTSQL)
        Else
            ' An incremental run needs the update date to be later than the last update. Otherwise
            ' sTSQL stays Nothing, and the block below does no query, no file write and no insert.
            If dUpdateDate > dLastUpdate Then
                ' Update
                sWhereClause = "(DatePosted = '" & CStr(dUpdateDate) & "' OR DatePosted = '" & CStr(dLastUpdate) & "')"            'The where clause to use the date posted and the update date.
                sWhereClause &= " AND (MGStockNumberIndustryID NOT LIKE 'IDX%')"
                ' Sorting by DatePosted descending inside each ticker puts the dUpdateDate row
                ' first. SaveInitialFundamentals keeps only the first row of each ticker, so the
                ' newer values are the ones written.
                BuildOrderSelectQuery(asAllTransactionKeys, sFilterList, String.Empty, sWhereClause, "MGTicker DESC, DatePosted DESC", sTSQL)
            End If
        End If

        If Not sTSQL Is Nothing Then
            oTempDT = oServerDB.GetDataTable(sTSQL, sEntity)
            SaveFundamentals("US", enuSymbolType.enuSymbolTypeStock, dUpdateDate, dLastUpdate, oTempDT, _
                             asForcedUpdateColumn, nForceSymbolType)
            oTempDT.Dispose()

            Dim sFileName As String = GetFundamentalsFileName("US", enuSymbolType.enuSymbolTypeStock, dLastUpdate)

            Dim sCommand As String = String.Format("INSERT INTO [FundamentalUpdates] ([LastUpdate],[DatePosted],[FileName]) VALUES ('{0}','{1}','{2}')", dLastUpdate, dUpdateDate, sFileName)
            ' A failed insert is only logged. The fundamentals file has already been replaced by
            ' then, so the file and the update table can disagree.
            If oServerDB.ExecuteNonQuery(sCommand) < 1 Then
                LogMsg("UpdateFundamentalsUpdateTable", TL("INSERT INTO [FundamentalUpdates] failed"))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Replaces the dated fundamentals file for a country and symbol type. dLastDate is accepted
    ''' but not used here. The header is the non-generic form built with the shared
    ''' masFundamentalKey. Rows go through SaveInitialFundamentals in keyed mode, so only the first
    ''' row of each key is written.
    ''' </summary>
    Public Sub SaveFundamentals(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As DateTime, ByVal dLastDate As DateTime, ByVal dtFunRows As DataTable, _
                           ByVal asForceColumnUpdate As String(), ByVal nForceSymbolType As enuSymbolType)
        Dim sFilePath As String = GetFundamentalsPath(sCountry, nType)

        If Not DirectoryExists(sFilePath) Then MkDir(sFilePath)

        Dim sFileName As String = GetFundamentalsFileName(sCountry, nType, dDate)
        ' The temporary name appends "TMP" directly, without a dot, so it stays in the same folder
        ' as the target and the final rename does not move it across folders.
        Dim sTempFile As String = sFileName & "TMP"

        If IO.File.Exists(sFileName) Then
            IO.File.Copy(sFileName, sTempFile)
        End If

        Dim oWriter As StreamWriter = New StreamWriter(sTempFile, False)
        oWriter.AutoFlush = True
        Try
            SaveFundamentalsHeader(False, String.Empty, masFundamentalKey, Nothing, oWriter, dtFunRows.Columns)
            SaveInitialFundamentals(dtFunRows, masFundamentalKey, False, oWriter)
            ' The target is locked exclusively before it is deleted, so no other process can hold
            ' it open while it is replaced.
            LockFile(sFileName, FileShare.None, LOCK_TIMEOUT)
            File.Delete(sFileName)
            ' The writer must be closed before the rename so that the temporary file is no longer
            ' held open. The second Close in the Finally block then has nothing left to do.
            If oWriter IsNot Nothing Then oWriter.Close()
            modAppUtils.RenameFile(sTempFile, sFileName, 3)
        Finally
            If oWriter IsNot Nothing Then oWriter.Close()
            ' On the success path the rename has already moved the temporary file away. If any
            ' earlier step threw, this removes the partial file so the next save starts clean.
            If File.Exists(sTempFile) Then File.Delete(sTempFile)
            UnlockFile(sFileName)
        End Try
    End Sub

    ''' <summary>
    ''' Writes a history file for a date using the generic header, which includes a table info line,
    ''' and then every row in full through SaveDataTableRecords. No rows are deduplicated. dLastDate
    ''' is accepted but not used here.
    ''' </summary>
    Public Sub SaveFundamentalsHistory(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As DateTime, ByVal dLastDate As DateTime, ByVal dtFunRows As DataTable, _
                                       ByVal nForceSymbolType As enuSymbolType)
        ' Prepare folder
        Dim sFilePath As String = GetFundamentalsPath(sCountry, nType)
        If Not DirectoryExists(sFilePath) Then MkDir(sFilePath)

        Dim sFullHistoryName As String = GetFundamentalsHistoryFileName(sCountry, nType, dDate)
        Dim sFileName As String = sFullHistoryName & "TMP"


        ' Delete temp if exists
        If File.Exists(sFileName) Then File.Delete(sFileName)

        If IO.File.Exists(sFullHistoryName) Then
            IO.File.Copy(sFullHistoryName, sFileName)
        End If

        Dim oWriter As StreamWriter = New StreamWriter(sFileName, False)
        oWriter.AutoFlush = True
        Try
            ' Save all the records one by one
            SaveDataTableHeader(True, "FundamentalsHistory,ForceInsert|PeriodEndDate:D,Symbol:S:16", oWriter, dtFunRows.Columns)
            SaveDataTableRecords(dtFunRows, oWriter)

            LockFile(sFullHistoryName, FileShare.None, LOCK_TIMEOUT)
            File.Delete(sFullHistoryName)
            If oWriter IsNot Nothing Then oWriter.Close()

            modAppUtils.RenameFile(sFileName, sFullHistoryName, 3)
        Finally
            If oWriter IsNot Nothing Then oWriter.Close()
            If File.Exists(sFileName) Then File.Delete(sFileName)
            UnlockFile(sFullHistoryName)
        End Try
    End Sub

    ''' <summary>
    ''' Writes a subscription file to a path chosen by the caller. The folder derived from the root
    ''' path, country, type and subscription is created only if it is missing; the file itself goes
    ''' to sOutputFile. bGenericFile selects both the header form and the row mode: generic files
    ''' write every row in full, and other files write one keyed row per run of equal first keys.
    ''' </summary>
    Public Sub SaveSubscriptions(ByVal sOutputFile As String, ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal sSubscription As String, ByVal sTableInfo As String, _
                                 ByVal asKeys As String(), ByVal asKeysTypes As String(), ByVal bGenericFile As Boolean, ByVal dDatePosted As DateTime, ByVal dtPSRows As DataTable)
        Dim sFilePath As String = CFileDatabase.GetSubscriptionsPath(msRootPath, sCountry, nSymbolType, sSubscription)

        If Not DirectoryExists(sFilePath) Then MkDir(sFilePath)

        ' This temporary name uses ".TMP" with a dot, while the other save routines in this class
        ' append "TMP" without one.
        Dim sTempFile As String = sOutputFile & ".TMP"

        If IO.File.Exists(sTempFile) Then File.Delete(sTempFile)
        If IO.File.Exists(sOutputFile) Then IO.File.Copy(sOutputFile, sTempFile)

        Dim oWriter As StreamWriter = New StreamWriter(sTempFile, False)
        oWriter.AutoFlush = True

        Try
            ' When the caller gives no keys, the default fundamentals key is used, so
            ' SaveInitialFundamentals always has a first key to group on.
            If asKeys Is Nothing Then asKeys = masFundamentalKey
            ' Save Header
            SaveFundamentalsHeader(bGenericFile, sTableInfo, asKeys, asKeysTypes, oWriter, dtPSRows.Columns)
            ' Save initial Dataset
            SaveInitialFundamentals(dtPSRows, asKeys, bGenericFile, oWriter)

            LockFile(sOutputFile, FileShare.None, LOCK_TIMEOUT)
            File.Delete(sOutputFile)
            If oWriter IsNot Nothing Then oWriter.Close()
            modAppUtils.RenameFile(sTempFile, sOutputFile, 3)
        Finally
            If oWriter IsNot Nothing Then oWriter.Close()
            If File.Exists(sTempFile) Then File.Delete(sTempFile)
            UnlockFile(sOutputFile)
        End Try
    End Sub
#End Region

#Region "Industries "
    ''' <summary>
    ''' Assumes the client-side columns come before DatePosted. Example: DatePosted at ordinal 5
    ''' gives 4. A table with no DatePosted column gets no column back from the indexer, so this
    ''' call fails.
    ''' </summary>
    Public Shared Function GetLastClientFieldPosition(ByVal dccDataColumn As DataColumnCollection) As Integer
        ' Return the ordinal position of the last client field 
        Return dccDataColumn("DatePosted").Ordinal - 1
    End Function

    ''' <summary>
    ''' Writes the industry groups file with the same replace sequence. bInitDataSet chooses between
    ''' writing the full data set and writing only changed rows. The changed-row path gets no column
    ''' ordinals.
    ''' </summary>
    Public Sub SaveIndustryGroups(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As DateTime, ByVal bInitDataSet As Boolean, ByVal dtDataRows As DataTable)
        Dim nLastClientColPos As Integer
        Dim sFilePath As String = GetFundamentalsPath(sCountry, nType)

        If Not DirectoryExists(sFilePath) Then MkDir(sFilePath)

        Dim sFileName As String = GetIndustryGroupFileName(sCountry, nType, dDate)
        Dim sTempFile As String = sFileName & "TMP"

        If IO.File.Exists(sFileName) Then
            IO.File.Copy(sFileName, sTempFile)
        End If

        Dim oWriter As StreamWriter = New StreamWriter(sTempFile, False)
        oWriter.AutoFlush = True
        Try
            ' The last client column position is computed inside the Try so that a missing
            ' DatePosted column still runs the cleanup in Finally.
            nLastClientColPos = GetLastClientFieldPosition(dtDataRows.Columns)

            ' Save Header
            CFileDatabase.SaveHeaderData(oWriter, nLastClientColPos, dtDataRows.Columns)
            ' Save initial Dataset
            If bInitDataSet Then
                CFileDatabase.SaveInitialDataSet(dtDataRows, oWriter)
            Else
                CFileDatabase.SaveChangedDataSet(dtDataRows, oWriter, Nothing)
            End If

            LockFile(sFileName, FileShare.None, LOCK_TIMEOUT)
            File.Delete(sFileName)
            If oWriter IsNot Nothing Then oWriter.Close()
            modAppUtils.RenameFile(sTempFile, sFileName, 3)
        Finally
            If oWriter IsNot Nothing Then oWriter.Close()
            If File.Exists(sTempFile) Then File.Delete(sTempFile)
            UnlockFile(sFileName)
        End Try
    End Sub

    '**********************************************************
    '* Sub:     UpdateIndustryGroupInfo
    '* Purpose: This routine updates the database with the info given in one 
    '* File. The name of the file is in the form INDUSTRY_GROUP derived from its table name.
    '* File Encoding:
    '*   INFO file name:'Version=19970125 
    '*                                      INDUSTRY_GROUP 
    '*                                      <IG fields>|<IG Values> 
    '*                                      ... 
    '*                                      <IG fields>|<IG Values> 
    '**********************************************************
    Public Function UpdateIndustryGroupInfo(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As DateTime) As Boolean
        ' Resolves the dated industry group file name, then hands it to the path-based overload.
        Dim sInfoFile As String = GetIndustryGroupFileName(sCountry, nType, dDate)
        Return UpdateIndustryGroupInfo(sCountry, nType, sInfoFile)
    End Function

    ''' <summary>
    ''' Returns False only when the file does not exist. If the symbols database cannot be obtained,
    ''' nothing is imported but True is still returned. The table and key names are fixed here and
    ''' passed to the client database, which does the import.
    ''' </summary>
    Public Function UpdateIndustryGroupInfo(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal sInfoFile As String) As Boolean
        Dim dbDatabase As CClientDatabase
        Dim sTableName As String = "IndustryGroups"
        Dim sKeyField As String = "GroupID"

        '*** Is there any INFO to process? 
        If Not File.Exists(sInfoFile) Then
            Return False
        End If

        dbDatabase = GetSymbolsDatabase(sCountry, nType)
        If dbDatabase IsNot Nothing Then
            dbDatabase.UpdateIndustryGroupInfo(sInfoFile, sTableName, sKeyField)
        End If

        Return True
    End Function
#End Region

#Region "Lists "
    '**********************************************************
    '* Sub:     UpdateListsInfo
    '* Purpose: This routine updates the database with the info given in one 
    '* File. The name of the file is in the form LISTS derived from its table name.
    '* File Encoding:
    '*   INFO file name:'Version=19970125 
    '*                                      LISTS 
    '*                                      <LISTS fields>|<LISTS Values> 
    '*                                      ... 
    '*                                      <LISTS fields>|<LISTS Values> 
    '**********************************************************
    Public Function UpdateListsInfo(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As DateTime) As Boolean
        ' Resolves the dated lists file name, then hands it to the path-based overload.
        Dim sInfoFile As String = GetFundamentalListsFileName(sCountry, nType, dDate)

        Return UpdateListsInfo(sCountry, nType, sInfoFile)
    End Function

    ''' <summary>
    ''' Returns False only when the file does not exist. True is returned even when no symbols
    ''' database is available and nothing is imported.
    ''' </summary>
    Public Function UpdateListsInfo(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal sInfoFile As String) As Boolean
        Dim dbDatabase As CClientDatabase
        Dim sTableName As String = "Lists"
        Dim sKeyField As String = "ListID"

        '*** Is there any INFO to process? 
        If Not File.Exists(sInfoFile) Then
            Return False
        End If

        dbDatabase = GetSymbolsDatabase(sCountry, nType)
        If dbDatabase IsNot Nothing Then
            dbDatabase.UpdateListsInfo(sInfoFile, sTableName, sKeyField)
        End If

        Return True
    End Function

    ''' <summary>
    ''' Reads the whole dated lists file into sFunListData. A missing file logs a message, clears
    ''' the output and returns False. A file that exists but is empty also returns False, with an
    ''' empty string as output.
    ''' </summary>
    Public Function LoadFundamentalLists(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As DateTime, ByRef sFunListData As String) As Boolean
        Dim sFileName As String

        sFileName = GetFundamentalListsFileName(sCountry, nType, dDate)

        If Not File.Exists(sFileName) Then
            sFunListData = String.Empty
            LogMsg("LoadFundamentals", " {0}: No FundamentalLists for this date.", sFileName)
            Return False
        End If

        Using oReader As New StreamReader(sFileName)
            sFunListData = oReader.ReadToEnd
        End Using

        Return (Not sFunListData Is Nothing AndAlso sFunListData.Length > 0)
    End Function

    ''' <summary>
    ''' Writes the lists file with the same replace sequence. In changed mode, anFunListsOrdinals is
    ''' passed on to SaveChangedDataSet.
    ''' </summary>
    Public Sub SaveFundamentalLists(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As DateTime, ByVal bInitDataSet As Boolean, ByVal anFunListsOrdinals As Integer(), ByVal dtDataRows As DataTable)
        Dim nLastClientColPos As Integer
        Dim sFilePath As String = GetFundamentalsPath(sCountry, nType)

        If Not DirectoryExists(sFilePath) Then MkDir(sFilePath)

        Dim sFileName As String = GetFundamentalListsFileName(sCountry, nType, dDate)
        Dim sTempFile As String = sFileName & "TMP"

        If IO.File.Exists(sFileName) Then
            IO.File.Copy(sFileName, sTempFile)
        End If

        Dim oWriter As StreamWriter = New StreamWriter(sTempFile, False)
        oWriter.AutoFlush = True
        Try
            nLastClientColPos = GetLastClientFieldPosition(dtDataRows.Columns)

            ' Save Header
            CFileDatabase.SaveHeaderData(oWriter, nLastClientColPos, dtDataRows.Columns)
            ' Save initial Dataset
            If bInitDataSet Then
                CFileDatabase.SaveInitialDataSet(dtDataRows, oWriter)
            Else
                CFileDatabase.SaveChangedDataSet(dtDataRows, oWriter, anFunListsOrdinals)
            End If

            LockFile(sFileName, FileShare.None, LOCK_TIMEOUT)
            File.Delete(sFileName)
            If oWriter IsNot Nothing Then oWriter.Close()
            modAppUtils.RenameFile(sTempFile, sFileName, 3)
        Finally
            If oWriter IsNot Nothing Then oWriter.Close()
            If File.Exists(sTempFile) Then File.Delete(sTempFile)
            UnlockFile(sFileName)
        End Try
    End Sub
#End Region

#Region "Folders "
    '**********************************************************
    '* Sub:     UpdateFoldersInfo
    '* Purpose: This routine updates the database with the info given in one 
    '* File. The name of the file is in the form FOLDERS derived from its table name.
    '* File Encoding:
    '*   INFO file name:'Version=19970125 
    '*                                      FOLDERS 
    '*                                      <FOLDERS fields>|<FOLDERS Values> 
    '*                                      ... 
    '*                                      <FOLDERS fields>|<FOLDERS Values> 
    '**********************************************************
    Public Function UpdateFoldersInfo(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As DateTime) As Boolean
        ' Resolves the dated folders file name, then hands it to the path-based overload.
        Dim sInfoFile As String = GetFundamentalFoldersFileName(sCountry, nType, dDate)

        Return UpdateFoldersInfo(sCountry, nType, sInfoFile)
    End Function

    ''' <summary>
    ''' Returns False only when the file does not exist. True is returned even when no symbols
    ''' database is available and nothing is imported.
    ''' </summary>
    Public Function UpdateFoldersInfo(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal sInfoFile As String) As Boolean
        Dim dbDatabase As CClientDatabase
        Dim sTableName As String = "Folders"
        Dim sKeyField As String = "FolderID"

        '*** Is there any INFO to process? 
        If Not File.Exists(sInfoFile) Then
            Return False
        End If

        dbDatabase = GetSymbolsDatabase(sCountry, nType)
        If dbDatabase IsNot Nothing Then
            dbDatabase.UpdateFoldersInfo(sInfoFile, sTableName, sKeyField)
        End If

        Return True
    End Function

    ''' <summary>
    ''' Writes the folders file with the same replace sequence. In changed mode, the ordinals array
    ''' is passed on to SaveChangedDataSet.
    ''' </summary>
    Public Sub SaveFundamentalFolders(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As DateTime, ByVal bInitDataSet As Boolean, ByVal anFunListsOrdinals As Integer(), ByVal dtDataRows As DataTable)
        Dim nLastClientColPos As Integer
        Dim sFilePath As String = GetFundamentalsPath(sCountry, nType)

        If Not DirectoryExists(sFilePath) Then MkDir(sFilePath)

        Dim sFileName As String = GetFundamentalFoldersFileName(sCountry, nType, dDate)
        Dim sTempFile As String = sFileName & "TMP"

        If IO.File.Exists(sFileName) Then
            IO.File.Copy(sFileName, sTempFile)
        End If

        Dim oWriter As StreamWriter = New StreamWriter(sTempFile, False)
        oWriter.AutoFlush = True
        Try
            nLastClientColPos = GetLastClientFieldPosition(dtDataRows.Columns)

            ' Save Header
            CFileDatabase.SaveHeaderData(oWriter, nLastClientColPos, dtDataRows.Columns)
            ' Save initial Dataset
            If bInitDataSet Then
                CFileDatabase.SaveInitialDataSet(dtDataRows, oWriter)
            Else
                CFileDatabase.SaveChangedDataSet(dtDataRows, oWriter, anFunListsOrdinals)
            End If

            LockFile(sFileName, FileShare.None, LOCK_TIMEOUT)
            File.Delete(sFileName)
            If oWriter IsNot Nothing Then oWriter.Close()
            modAppUtils.RenameFile(sTempFile, sFileName, 3)
        Finally
            If oWriter IsNot Nothing Then oWriter.Close()
            If File.Exists(sTempFile) Then File.Delete(sTempFile)
            UnlockFile(sFileName)
        End Try
    End Sub
#End Region

#Region "Fundamental Criteria "
    ''' <summary>
    ''' Writes the fundamental criteria file with the same replace sequence. In changed mode,
    ''' anFunCriteriaOrdinals is passed on to SaveChangedDataSet.
    ''' </summary>
    Public Sub SaveFundamentalCriteria(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As DateTime, ByVal bInitDataSet As Boolean, ByVal anFunCriteriaOrdinals As Integer(), _
                                       ByVal dtDataRows As DataTable)
        Dim nLastClientColPos As Integer
        Dim sFilePath As String = GetFundamentalsPath(sCountry, nType)

        If Not DirectoryExists(sFilePath) Then MkDir(sFilePath)

        Dim sFileName As String = GetFundamentalCriteriaFileName(sCountry, nType, dDate)
        Dim sTempFile As String = sFileName & "TMP"

        If IO.File.Exists(sFileName) Then
            IO.File.Copy(sFileName, sTempFile)
        End If

        Dim oWriter As StreamWriter = New StreamWriter(sTempFile, False)
        oWriter.AutoFlush = True
        Try
            nLastClientColPos = GetLastClientFieldPosition(dtDataRows.Columns)

            ' Save Header
            CFileDatabase.SaveHeaderData(oWriter, nLastClientColPos, dtDataRows.Columns)
            ' Save initial Dataset
            If bInitDataSet Then
                CFileDatabase.SaveInitialDataSet(dtDataRows, oWriter)
            Else
                CFileDatabase.SaveChangedDataSet(dtDataRows, oWriter, anFunCriteriaOrdinals)
            End If

            LockFile(sFileName, FileShare.None, LOCK_TIMEOUT)
            File.Delete(sFileName)
            If oWriter IsNot Nothing Then oWriter.Close()
            modAppUtils.RenameFile(sTempFile, sFileName, 3)
        Finally
            If oWriter IsNot Nothing Then oWriter.Close()
            If File.Exists(sTempFile) Then File.Delete(sTempFile)
            UnlockFile(sFileName)
        End Try
    End Sub

    '**********************************************************
    '* Sub:     UpdateFundamentalCriteriaInfo
    '* Purpose: This routine updates the database with the info given in one 
    '* File. The name of the file is in the form FUNDAMENTAL_CRITERIA derived from its table name.
    '* File Encoding:
    '*   INFO file name:'Version=19970125 
    '*                                      FUNDAMENTAL_CRITERIA 
    '*                                      <FUNDAMENTAL_CRITERIA fields>|<FUNDAMENTAL_CRITERIA Values> 
    '*                                      ... 
    '*                                      <FUNDAMENTAL_CRITERIA fields>|<FUNDAMENTAL_CRITERIA Values> 
    '**********************************************************
    Public Function UpdateFundamentalCriteria(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As DateTime) As Boolean
        ' Resolves the dated criteria file name, then hands it to
        ' UpdateFundamentalCriteriaInformation.
        Dim sInfoFile As String = GetFundamentalCriteriaFileName(sCountry, nType, dDate)

        Return UpdateFundamentalCriteriaInformation(sCountry, nType, sInfoFile)
    End Function

    ''' <summary>
    ''' Returns False only when the file does not exist. True is returned even when no symbols
    ''' database is available and nothing is imported. The criteria table uses ShortName as its key.
    ''' </summary>
    Public Function UpdateFundamentalCriteriaInformation(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal sInfoFile As String) As Boolean
        Dim dbDatabase As CClientDatabase
        Dim sTableName As String = "FundamentalCriteria"
        Dim sKeyField As String = "ShortName"

        '*** Is there any INFO to process? 
        If Not File.Exists(sInfoFile) Then
            Return False
        End If

        dbDatabase = GetSymbolsDatabase(sCountry, nType)
        If dbDatabase IsNot Nothing Then
            dbDatabase.UpdateFundamentalCriteriaInfo(sInfoFile, sTableName, sKeyField)
        End If

        Return True
    End Function

    ''' <summary>
    ''' Reads the whole dated criteria file into sFunCriteriaData. Both a missing file and an empty
    ''' file return False; a missing file also logs a message.
    ''' </summary>
    Public Function LoadFundamentalCriteria(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As DateTime, ByRef sFunCriteriaData As String) As Boolean
        Dim sFileName As String

        sFileName = GetFundamentalCriteriaFileName(sCountry, nType, dDate)

        If Not File.Exists(sFileName) Then
            sFunCriteriaData = String.Empty
            LogMsg("LoadFundamentalCriteria", " {0}: No Fundamental Criteria for this date.", sFileName)
            Return False
        End If

        Using oReader As New StreamReader(sFileName)
            sFunCriteriaData = oReader.ReadToEnd
        End Using

        Return (Not sFunCriteriaData Is Nothing AndAlso sFunCriteriaData.Length > 0)
    End Function
#End Region

#Region "Get HIstory Bars "
    ''' <summary>
    ''' Resolves the symbol's history file name and loads it through the file-name overload, so
    ''' split and dividend adjustments apply here too.
    ''' </summary>
    Public Function LoadHistory(ByVal tSymbol As TypeSymbol, ByRef atBars() As TypeBar, ByRef nNumBars As Integer) As Boolean
        Dim sFileName As String

        sFileName = GetHistoryFileName(tSymbol)
        Return LoadHistory(tSymbol, sFileName, atBars, nNumBars)
    End Function

    ''' <summary>
    ''' Opens the file for shared reading, parses it through the stream overload and applies split
    ''' and dividend adjustments only after a successful parse. Splits are always applied before
    ''' dividends.
    ''' </summary>
    Public Function LoadHistory(ByVal tSymbol As TypeSymbol, ByVal sFileName As String, ByRef atBars() As TypeBar, ByRef nNumBars As Integer) As Boolean
        Dim stmHistory As FileStream

        ' The outputs are reset before any check, so a caller that gets False always sees zero
        ' bars and an empty array.
        nNumBars = 0
        ReDim atBars(-1)

        If Not File.Exists(sFileName) Then Return False

        stmHistory = OpenFile(sFileName, FileMode.Open, FileAccess.Read, FileShare.Read, False, LOCK_TIMEOUT)
        ' An empty file is closed here and reported as False without parsing. The Try below only
        ' covers the parsing path.
        If stmHistory.Length = 0 Then
            CloseFile(stmHistory, False)
            Return False
        End If

        Try
            If LoadHistory(stmHistory, tSymbol, sFileName, atBars, nNumBars) Then
                If mbSplitsAdjustment Then ApplySplits(tSymbol, atBars, nNumBars)
                If mbDividendAdjustment Then ApplyDividends(tSymbol, atBars, nNumBars)
                Return True
            Else
                Return False
            End If
        Finally
            CloseFile(stmHistory, False)
        End Try
    End Function

    ''' <summary>
    ''' Loads the full history, then keeps the bars from the first bar on or after dStartDate
    ''' through the last bar on or before dEndDate. The binary searches rely on the bars being
    ''' sorted by date. Example: bars on days 1 to 5, a start between days 1 and 2 and an end
    ''' between days 3 and 4 give start index 1, end index 2 and two bars.
    ''' </summary>
    Public Function LoadHistory(ByVal tSymbol As TypeSymbol, ByVal dStartDate As Date, ByVal dEndDate As Date, ByRef atBars() As TypeBar, ByRef nNumBars As Integer) As Boolean
        Dim atBarSource() As TypeBar = Nothing
        Dim nNumSourceBars As Integer
        Dim nStartIndex As Integer
        Dim nEndIndex As Integer

        If Not LoadHistory(tSymbol, atBarSource, nNumSourceBars) Then Return False

        ' Find indexes of bars in range
        nStartIndex = Array.BinarySearch(atBarSource, dStartDate)
        ' A negative BinarySearch result is the complement of the insertion point, so Not turns it
        ' into the index of the first later bar.
        If nStartIndex < 0 Then nStartIndex = Not nStartIndex ' Index of closest
        nEndIndex = Array.BinarySearch(atBarSource, dEndDate)
        If nEndIndex < 0 Then
            ' For the end date, one is subtracted from the insertion point so the range stops at
            ' the last bar before dEndDate.
            nEndIndex = (Not nEndIndex) - 1 ' Index of the last bar before dEndDate
        End If

        nNumBars = nEndIndex - nStartIndex + 1
        ' A range with no bars between the dates gives zero and reports False.
        If nNumBars = 0 Then Return False

        ' When the range covers every bar, the loaded array is returned as it is instead of being
        ' copied.
        If nNumBars = nNumSourceBars Then
            atBars = atBarSource
        Else
            ReDim atBars(nNumBars - 1)
            Array.Copy(atBarSource, nStartIndex, atBars, 0, nNumBars)
        End If

        Return True
    End Function
#End Region

End Class 'CFileDatabase
