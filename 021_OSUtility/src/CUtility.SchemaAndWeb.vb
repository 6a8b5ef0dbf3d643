' Sets up and versions DAO results databases, opens web addresses read from INI settings, fetches
' URLs, streams short strings over binary readers and writers, and wraps a few Win32 window,
' sound, colour and bitmap calls. The schema helpers each run DDL against an already opened
' dao.Database. The query-def helpers drop and re-create named saved parameter queries, so they
' can run again on an existing file. CheckResultsVersion may close, delete and re-create the
' database file, handing the new object back through its ByRef argument, so a caller must keep
' using that returned reference. Most routines catch exceptions through FilterNativeException and
' LogError; a Function that catches one falls through and returns its type's default value.
Imports System.Runtime.InteropServices
Imports EldeLin
Imports System.Diagnostics
Imports System.Web
Imports System.Threading
Imports System.Security.Cryptography
Imports dao
Imports C1.Win.C1TrueDBGrid
Imports System.IO
Imports System.ServiceModel

Partial Public Class CUtility

#Region "Static Custom Database Interface"

    ' *********************************************************************
    '  CreateConditionInfoTable(oResultsDB)
    ' *********************************************************************
    Private Sub CreateConditionInfoTable(ByVal oResultsDB As dao.Database)

        ' Condition is the primary key, so inserting the same condition text twice fails. The
        ' COUNTER column numbers each row automatically, which is why the insert query built in
        ' SetupConditionInfoQueryDefs supplies only [Condition]. The CREATE TABLE fails if the
        ' table already exists, so the index statements below run only on a database that lacked
        ' it.
        Dim sSQL As String

        ' Logic taken from frmStrategyFinder.DAOSaveResults

        sSQL = "CREATE TABLE [ConditionInfo] ([Condition]      TEXT(255) NOT NULL, " & _
                                          " [ConditionIndex] COUNTER NOT NULL, " & _
                                          "Primary Key ([Condition]))"
        oResultsDB.Execute(sSQL)

        sSQL = "Create Index [ConditionInfo_SEEK_CONDITIONS] " & _
                    "ON [ConditionInfo] ([Condition]);"
        oResultsDB.Execute(sSQL)

        sSQL = "Create Index [ConditionInfo_SEEK_INDEX] " & _
                    "ON [ConditionInfo] ([ConditionIndex]);"
        oResultsDB.Execute(sSQL)

    End Sub


    ' *********************************************************************
    '  CreatePatternAnalysisTable(oResultsDB)
    ' *********************************************************************
    Private Sub CreatePatternAnalysisTable(ByVal oResultsDB As dao.Database)

        ' The composite key (SymbolIndex, PatternName) keeps one analysis row per symbol and
        ' pattern pair. PatternAnalysis_INSERT_STAT therefore fails for a pair already present
        ' unless PatternAnalysis_DELETE_STATS removes it first.
        Dim sSQL As String

        ' Logic taken from frmUpdate.DAOSaveResults

        sSQL = "CREATE TABLE [PatternAnalysis] ([SymbolIndex]   INT NOT NULL, " & _
                                           " [PatternName]   TEXT(255) NOT NULL, " & _
                                           " [LastBarDate]   DATE NOT NULL, " & _
                                           " [LastAnalyzed]  DATE NOT NULL, " & _
               "Primary Key ([SymbolIndex], [PatternName]))"
        oResultsDB.Execute(sSQL)

        sSQL = "Create Index [PatternAnalysis_SEEK_RESULTS] " & _
                    "ON [PatternAnalysis] ([SymbolIndex], [PatternName]);"
        oResultsDB.Execute(sSQL)

    End Sub

    ' *********************************************************************
    '  CreatePatternResultsTable(oResultsDB)
    ' *********************************************************************
    Private Sub CreatePatternResultsTable(ByVal oResultsDB As dao.Database)

        ' One PatternData blob per SymbolIndex; the PK_SymbolIndex constraint rejects a second row
        ' for the same index.
        Dim sSQL As String

        ' Logic taken from frmUpdate.DAOSaveResults

        sSQL = "CREATE TABLE [PatternResults] ([SymbolIndex]       INT NOT NULL, " & _
                                          " [PatternData]       IMAGE, " & _
               "CONSTRAINT PK_SymbolIndex PRIMARY KEY ([SymbolIndex]))"
        oResultsDB.Execute(sSQL)

    End Sub


    ' *********************************************************************
    '  CreateStrategyFinderResultsTable(oResultsDB)
    ' *********************************************************************
    Private Sub CreateStrategyFinderResultsTable(ByVal oResultsDB As dao.Database)

        ' A single unkeyed IMAGE column, so the table places no limit on how many result blobs are
        ' stored or in what order.
        Dim sSQL As String

        ' Logic taken from clsPackage.DoCreateCurrentResultsTable,
        ' clsPackage.DoCreateMasterResultsTable, and
        ' clsPackage.DoCreateHoldingsResultsTable

        sSQL = "CREATE TABLE [StrategyFinderResults] ([ResultsData] IMAGE)"
        oResultsDB.Execute(sSQL)

    End Sub

    ' *********************************************************************
    '  SetupSymbolInfoQueryDefs(oResultsDB)
    ' *********************************************************************
    Private Sub SetupSymbolInfoQueryDefs(ByVal oResultsDB As dao.Database)

        ' Drop-then-create makes this routine repeatable: DAO raises an error when CreateQueryDef
        ' is given a name that already exists.
        Dim nCtr As Integer
        Dim sSQLInsert As String
        Dim sSQLDelete As String
        Dim sSQLDeletePC As String

        ' First, we remove all these queries (if they exist)

        nCtr = 0
        ' The counter advances only when nothing is deleted, because Delete shifts later query
        ' defs down one position. Incrementing after a delete would skip the next entry.
        ' QueryDefs.Count is re-read on each pass because it shrinks as matches are removed.
        Do While nCtr < oResultsDB.QueryDefs.Count
            ' StrComp with CompareMethod.Text matches the names case-insensitively, so
            ' "symbolinfo_insert_symbol" is removed too.
            If StrComp(oResultsDB.QueryDefs(nCtr).Name, "SymbolInfo_INSERT_SYMBOL", CompareMethod.Text) = 0 Or _
               StrComp(oResultsDB.QueryDefs(nCtr).Name, "SymbolInfo_DELETE_SYMBOL", CompareMethod.Text) = 0 Or _
               StrComp(oResultsDB.QueryDefs(nCtr).Name, "SymbolInfo_DELETE_SYMBOL_PC", CompareMethod.Text) = 0 Then
                oResultsDB.QueryDefs.Delete(oResultsDB.QueryDefs(nCtr).Name)
            Else
                nCtr = nCtr + 1
            End If
        Loop

        ' Insert a symbol into the SymbolInfo table

        sSQLInsert = "Parameters [parSymbol] Text, [parCountry] Text, [parExchange] Text, " & _
                            "[parSymbolType] Int, [parPeriodicity] Int, [parCompression] Int; " & _
               "Insert Into [" & SQLFixup(SYMBOL_INFO_TABLE) & "] (" & _
                            "[Symbol], [Country], [Exchange], [SymbolType], " & _
                            "[Periodicity], [Compression]) " & _
               "Values(" & _
                            "[parSymbol], [parCountry], [parExchange], [parSymbolType], " & _
                            "[parPeriodicity], [parCompression]);"

        ' Remove a complete symbol from the SymbolInfo table

        sSQLDelete = "Parameters [parSymbol] Text, [parCountry] Text, [parExchange] Text, " & _
                            "[parSymbolType] Int; " & _
               "Delete From [" & SQLFixup(SYMBOL_INFO_TABLE) & "] " & _
               "Where [Symbol] = [parSymbol] " & _
                  "AND [Country] = [parCountry] " & _
                  "AND [Exchange] = [parExchange] " & _
                  "AND [SymbolType] = [parSymbolType];"

        ' Remove a particular periodicity and compression level of symbol from the SymbolInfo table

        sSQLDeletePC = "Parameters [parSymbol] Text, [parCountry] Text, [parExchange] Text, " & _
                            "[parSymbolType] Int, [parPeriodicity] Int, [parCompression] Int; " & _
               "Delete From [" & SQLFixup(SYMBOL_INFO_TABLE) & "] " & _
               "Where [Symbol] = [parSymbol] " & _
                  "AND [Country] = [parCountry] " & _
                  "AND [Exchange] = [parExchange] " & _
                  "AND [SymbolType] = [parSymbolType] " & _
                  "And [Periodicity] = [parPeriodicity] " & _
                  "AND [Compression] = [parCompression];"

        ' The queries are saved inside the database file. Callers run them by name and fill each
        ' [par...] parameter declared in its PARAMETERS clause; the target table name is fixed
        ' into the SQL text when it is saved.
        oResultsDB.CreateQueryDef("SymbolInfo_INSERT_SYMBOL", sSQLInsert)
        oResultsDB.CreateQueryDef("SymbolInfo_DELETE_SYMBOL", sSQLDelete)
        oResultsDB.CreateQueryDef("SymbolInfo_DELETE_SYMBOL_PC", sSQLDeletePC)

    End Sub

    ' *********************************************************************
    '  SetupConditionInfoQueryDefs(oResultsDB)
    ' *********************************************************************
    Private Sub SetupConditionInfoQueryDefs(ByVal oResultsDB As dao.Database)

        ' Same drop-and-recreate pattern as SetupSymbolInfoQueryDefs, for the two ConditionInfo
        ' queries.
        Dim nCtr As Integer
        Dim sSQLInsert As String
        Dim sSQLDelete As String

        ' First, we remove all these queries (if they exist)

        nCtr = 0
        Do While nCtr < oResultsDB.QueryDefs.Count
            If StrComp(oResultsDB.QueryDefs(nCtr).Name, "ConditionInfo_INSERT_CONDITION", CompareMethod.Text) = 0 Or _
               StrComp(oResultsDB.QueryDefs(nCtr).Name, "ConditionInfo_DELETE_CONDITION", CompareMethod.Text) = 0 Then
                oResultsDB.QueryDefs.Delete(oResultsDB.QueryDefs(nCtr).Name)
            Else
                nCtr = nCtr + 1
            End If
        Loop

        ' Insert a condition into the ConditionInfo table

        sSQLInsert = "Parameters [parCondition] Text; " & _
               "Insert Into [" & SQLFixup(CONDITION_INFO_TABLE) & "] (" & _
                            "[Condition]) " & _
               "Values(" & _
                            "[parCondition]);"

        ' Remove a complete condition from the ConditionInfo table

        sSQLDelete = "Parameters [parCondition] Text; " & _
               "Delete From [" & SQLFixup(CONDITION_INFO_TABLE) & "] " & _
               "Where [Condition] = [parCondition];"

        ' The insert passes only the condition text; ConditionIndex is assigned by the table's
        ' COUNTER column.
        oResultsDB.CreateQueryDef("ConditionInfo_INSERT_CONDITION", sSQLInsert)
        oResultsDB.CreateQueryDef("ConditionInfo_DELETE_CONDITION", sSQLDelete)

    End Sub

    ' *********************************************************************
    '  SetupPatternAnalysisQueryDefs(oResultsDB)
    ' *********************************************************************
    Private Sub SetupPatternAnalysisQueryDefs(ByVal oResultsDB As dao.Database)

        ' Same drop-and-recreate pattern, for the three PatternAnalysis queries.
        Dim nCtr As Integer
        Dim sSQLInsert As String
        Dim sSQLDeleteStats As String
        Dim sSQLDeleteSymbol As String

        ' First, we remove all these queries (if they exist)

        nCtr = 0
        Do While nCtr < oResultsDB.QueryDefs.Count
            If StrComp(oResultsDB.QueryDefs(nCtr).Name, "PatternAnalysis_INSERT_STAT", CompareMethod.Text) = 0 Or _
               StrComp(oResultsDB.QueryDefs(nCtr).Name, "PatternAnalysis_DELETE_STATS", CompareMethod.Text) = 0 Or _
               StrComp(oResultsDB.QueryDefs(nCtr).Name, "PatternAnalysis_DELETE_SYMBOL", CompareMethod.Text) = 0 Then
                oResultsDB.QueryDefs.Delete(oResultsDB.QueryDefs(nCtr).Name)
            Else
                nCtr = nCtr + 1
            End If
        Loop

        ' Insert a symbol/pattern analysis stat into the PatternAnalysis table

        sSQLInsert = "Parameters [parSymbolIndex] Int, [parPatternName] Text, " & _
                            "[parLastBarDate] Text, [parLastAnalyzed] Date; " & _
               "Insert Into [" & SQLFixup(PATTERN_ANALYSIS_TABLE) & "] (" & _
                            "[SymbolIndex], [PatternName], [LastBarDate], [LastAnalyzed]) " & _
               "Values(" & _
                            "[parSymbolIndex], [parPatternName], [parLastBarDate], [parLastAnalyzed]);"

        ' Remove a particular symbol/pattern stat from the PatternAnalysis table

        sSQLDeleteStats = "Parameters [parSymbolIndex] Int, [parPatternName] Text; " & _
               "Delete From [" & SQLFixup(PATTERN_ANALYSIS_TABLE) & "] " & _
               "Where [SymbolIndex] = [parSymbolIndex] AND [PatternName] = [parPatternName];"

        ' Remove a complete symbol from the PatternAnalysis table

        sSQLDeleteSymbol = "Parameters [parSymbolIndex] Int; " & _
               "Delete From [" & SQLFixup(PATTERN_ANALYSIS_TABLE) & "] " & _
               "Where [SymbolIndex] = [parSymbolIndex];"

        ' DELETE_STATS clears one symbol and pattern pair, while DELETE_SYMBOL clears every
        ' pattern row for a symbol index.
        oResultsDB.CreateQueryDef("PatternAnalysis_INSERT_STAT", sSQLInsert)
        oResultsDB.CreateQueryDef("PatternAnalysis_DELETE_STATS", sSQLDeleteStats)
        oResultsDB.CreateQueryDef("PatternAnalysis_DELETE_SYMBOL", sSQLDeleteSymbol)

    End Sub

    ' *********************************************************************
    '  CheckResultsVersion()
    ' *********************************************************************
    Private Sub CheckResultsVersion(ByRef oResultsDB As dao.Database, ByVal oFileInfo As FileInfo, ByVal bNewDatabase As Boolean)

        ' TableDefs is refreshed so that DAOTableExists sees tables created since the collection
        ' was last loaded.
        oResultsDB.TableDefs.Refresh()

        ' There are three cases. A new file with no Version table gets one stamped "20 PR2L". An
        ' existing file without the table is rebuilt. A file whose stored number differs, compared
        ' case-insensitively, is also rebuilt. A matching version leaves the database untouched.
        If Not DAOTableExists(oResultsDB, "Version") Then
            If bNewDatabase Then
                AddVersionTable(oResultsDB, "20 PR2L")
            Else
                ConvertResultsToLatestVersion(oResultsDB, oFileInfo, "20 PR2L")
            End If
        Else
            ' GetVersionNumber returns an empty string when the table has no row or a null Number,
            ' so that case also triggers a rebuild.
            If StrComp(GetVersionNumber(oResultsDB), "20 PR2L", CompareMethod.Text) <> 0 Then
                ConvertResultsToLatestVersion(oResultsDB, oFileInfo, "20 PR2L")
            End If
        End If

    End Sub


    ' *********************************************************************
    '  AddVersionTable()
    ' *********************************************************************
    Private Shared Sub AddVersionTable(ByVal oDB As dao.Database, ByVal sVersion As String)

        ' The Version table holds a single text row. SQLFixup is applied to the value before it is
        ' embedded in the quoted literal.
        Dim sSQL As String

        sSQL = "CREATE TABLE [Version] ([Number] TEXT(32) NOT NULL)"
        oDB.Execute(sSQL)

        sSQL = "INSERT INTO [Version] ([Number]) VALUES('" & SQLFixup(sVersion) & "')"
        oDB.Execute(sSQL)

    End Sub

    ' *********************************************************************
    '  GetVersionNumber()
    ' *********************************************************************
    Private Function GetVersionNumber(ByVal oResultsDB As dao.Database) As String

        ' The default of an empty string is what comes back when the Version table has no rows or
        ' its first Number is null.
        Dim oRS As dao.Recordset
        Dim sSQL As String

        GetVersionNumber = ""

        sSQL = "Select [Number] From [Version]"
        ' A forward-only, read-only recordset is enough, since only the first row is read. The
        ' Finally closes it even if reading the field throws.
        oRS = oResultsDB.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenForwardOnly, dao.RecordsetOptionEnum.dbReadOnly)
        Try
            If Not oRS.EOF Then
                If Not IsDBNull(oRS.Fields("Number").Value) Then
                    GetVersionNumber = CStr(oRS.Fields("Number").Value)
                End If
            End If
        Finally
            oRS.Close()
        End Try

    End Function


    ' *********************************************************************
    '  ConvertResultsToLatestVersion()
    ' *********************************************************************
    Private Sub ConvertResultsToLatestVersion(ByRef oResultsDB As dao.Database, ByVal oFileInfo As FileInfo, ByVal sVersion As String)

        ' Rebuilding discards the old file outright: the open database is closed, the file is
        ' deleted, and an empty database is created at the same path. Because oResultsDB is ByRef,
        ' the caller receives the newly opened database.
        Dim oUtil As New OSUtility.CUtility
        Dim sSQL As String

        ' The database must be closed before the file can be deleted.
        oResultsDB.Close()
        oResultsDB = Nothing
        oFileInfo.Delete()

        ' Create a *NEW* Strategy Results database
        goDBEngine.CreateDatabase(oFileInfo.FullName, ";LANGID=0x0409;CP=1252;COUNTRY=0")

        ' Open up the new results database
        oResultsDB = goDBEngine.OpenDatabase(oFileInfo.FullName, False, False)

        ' Create a version table
        sSQL = "CREATE TABLE [Version] ([Number] TEXT(32) NOT NULL)"
        ' These steps are the same as AddVersionTable, writing sVersion as the only version row of
        ' the fresh file.
        oResultsDB.Execute(sSQL)

        sSQL = "INSERT INTO [Version] ([Number]) VALUES('" & SQLFixup(sVersion) & "')"
        oResultsDB.Execute(sSQL)

    End Sub

#End Region

#Region "Static Custom Web Functions"

    ' *********************************************************************
    '  JumpToWebVB6()
    ' *********************************************************************
    <Obsolete("To be used only from VB6")> _
    Public Sub JumpToWebVB6(ByVal sCustNumber As String, _
                           ByVal sPath As String, _
                           ByVal sSection As String, _
                           ByVal sItem As String, _
                           ByVal sDefault As String)

        ' Keeps native-exception filtering and logging around JumpToWeb, which already catches
        ' internally.
        Dim sErr As String = String.Empty

        Try
            JumpToWeb(sCustNumber, sPath, sSection, sItem, sDefault)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sErr)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErr, False)
        End Try

    End Sub

    ''' <summary>
    ''' Opens the address with its default handler: through shell32's ShellExecute (no verb) on
    ''' Windows; where shell32 is missing (Mono on Linux, as CIni tells kernel32's absence) through
    ''' the system's default handler, xdg-open.
    ''' </summary>
    Public Shared Sub OpenAddress(ByVal sAddress As String)
        If Environment.OSVersion.Platform = PlatformID.Win32NT Then
            ShellExecute(0, Nothing, sAddress, Nothing, Nothing, 1)
        Else
            ' Wrapping the address in quotes passes it as one argument to xdg-open, even if it
            ' contains spaces. With UseShellExecute False, xdg-open is started directly. Dispose
            ' only releases the Process object and does not wait for the handler.
            Process.Start(New ProcessStartInfo("xdg-open", """" & sAddress & """") With {.UseShellExecute = False}).Dispose()
        End If
    End Sub

    ' *********************************************************************
    ' *********************************************************************
    Public Shared Sub JumpToWeb(ByVal sCustNumber As String, _
                           ByVal sPath As String, _
                           ByVal sSection As String, _
                           ByVal sItem As String, _
                           ByVal sDefault As String)

        ' The base address comes from the INI entry sSection/sItem in the file sPath, with
        ' sDefault used as the fallback.
        Dim sErr As String = String.Empty

        Try
            Dim sAddress As String

            sAddress = CIni.LoadStringFromIni(sPath, sSection, sItem, sDefault)
            ' The customer number is appended only when the address ends with "custnum=", compared
            ' case-insensitively. For example, "...?CustNum=" with "123" becomes
            ' "...?CustNum=123", while any other ending is opened unchanged. Right returns the
            ' whole string when it is shorter than 8 characters.
            If LCase(Right(sAddress, 8)) = "custnum=" Then
                sAddress = sAddress & sCustNumber
            End If

            OpenAddress(sAddress)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sErr)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErr, False)
        End Try

    End Sub

    ' *********************************************************************
    ' *********************************************************************
    Public Shared Sub JumpToWebEx(ByVal sPage As String, _
                           ByVal sPath As String, _
                           ByVal sSection As String, _
                           ByVal sItem As String, _
                           ByVal sDefault As String)

        ' Unlike JumpToWeb, sPage is always appended to the INI address, with no check on how it
        ' ends.
        Dim sErr As String = String.Empty

        Try
            Dim sAddress As String

            sAddress = CIni.LoadStringFromIni(sPath, sSection, sItem, sDefault)
            sAddress = sAddress & sPage

            OpenAddress(sAddress)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sErr)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErr, False)
        End Try

    End Sub

    ' *********************************************************************
    ' *********************************************************************
    Public Sub JumpToWebGXT(ByVal sSymbol As String, _
                            ByVal sPath As String, _
                            ByVal sSection As String, _
                            ByVal sItem As String, _
                            ByVal sDefault As String)

        ' The symbol is appended only when the INI address ends with "symbol=", compared
        ' case-insensitively over its last 7 characters.
        Dim sErr As String = String.Empty

        Try
            Dim sAddress As String

            sAddress = CIni.LoadStringFromIni(sPath, sSection, sItem, sDefault)
            If LCase(Right(sAddress, 7)) = "symbol=" Then
                sAddress = sAddress & sSymbol
            End If

            OpenAddress(sAddress)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sErr)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErr, False)
        End Try

    End Sub

#Region "URL Processing"

    ' *********************************************************************
    ' *********************************************************************
    <Obsolete("Should only be called from VB6")> _
    Public Function ReadURLVB6(ByVal sURL As String) As String

        Dim sErr As String = String.Empty

        Try
            ' If ReadURL throws, the filtered catch below logs it and the function returns
            ' Nothing.
            ReadURLVB6 = ReadURL(sURL)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sErr)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErr, False)
        End Try

    End Function

    ' *********************************************************************
    ' *********************************************************************
    <Obsolete("Should only be called from VB6")> _
    Public Sub ProcessURLDeferred(ByVal sURL As String)
        Dim sErr As String = String.Empty

        ' QueueUserWorkItem returns at once. The fetched text is thrown away, and failures during
        ' the fetch are logged by ProcessURLDeferredDoTheJob on the pool thread rather than here.
        Try
            ' Call the deferred URL processing routine in background thread

            ThreadPool.QueueUserWorkItem(AddressOf ProcessURLDeferredDoTheJob, sURL)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sErr)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErr, False)
        End Try

    End Sub

    ' *********************************************************************
    ' *********************************************************************
    Public Shared Sub ProcessURLDeferredDoTheJob(ByVal oState As Object)

        Dim sErr As String = String.Empty

        Try

            ' The queued state object is the URL string passed by ProcessURLDeferred, so CStr
            ' recovers it.
            ReadURL(CStr(oState))

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sErr)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErr, False)
        End Try

    End Sub

    ' *********************************************************************
    ' *********************************************************************
    Public Shared Function ReadURL(ByVal sURL As String) As String

        ' bCache is never assigned here, so CInet.ReadURL receives its default value False.
        Dim bCache As Boolean
        Dim sErr As String = String.Empty

        Try

            ' Using disposes the CInet object whether the read succeeds or throws. On a caught
            ' failure, ReadURL returns Nothing.
            Using oNet As New CInet(gnInternetTimeOut, False)
                ReadURL = oNet.ReadURL(sURL, bCache)
            End Using

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sErr)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErr, False)
        End Try

    End Function

#End Region

#Region "Binary Streaming for Sockets"

    ' *********************************************************************
    ' *********************************************************************
    Public Shared Sub StringToBinary(ByVal sString As String, ByVal oBin As BinaryWriter)

        ' The format is one length byte followed by the characters, read back by StringFromBinary.
        ' For example, "ABC" is written as the byte 3 and then A, B, C in the writer's encoding.
        Dim sErr As String = String.Empty

        Try
            ' The length must fit in a byte (0 to 255). A longer string makes CByte raise an
            ' OverflowException before any data is written.
            oBin.Write(CByte(sString.Length))
            ' The prefix counts characters, not encoded bytes, which matches StringFromBinary's
            ' ReadChars call.
            oBin.Write(sString.ToCharArray)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sErr)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErr, False)
        End Try

    End Sub

    ' *********************************************************************
    ' *********************************************************************
    Public Shared Function StringFromBinary(ByVal oBin As BinaryReader) As String

        ' The reader must use the same encoding as the writer, because ReadChars decodes
        ' characters and not bytes.
        Dim nLength As Byte
        Dim sErr As String = String.Empty

        Try
            nLength = oBin.ReadByte
            ' With a zero length byte, this returns an empty string. If the stream ends before
            ' nLength characters are read, fewer characters are returned.
            Return New String(oBin.ReadChars(CInt(nLength)))

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sErr)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErr, False)
        End Try

    End Function

#End Region

#End Region

#Region "Static Custom Functions"

    ' *********************************************************************
    ' *********************************************************************
    Public Shared Function PlaySound(ByVal sPath As String) As Boolean

        ' A missing file returns False without calling PlaySoundDLL. On a caught exception, the
        ' function returns False by default.
        Dim sErr As String = String.Empty

        Try
            If File.Exists(sPath) Then
                ' The result of PlaySoundDLL is returned directly as the success flag.
                Return PlaySoundDLL(sPath, 0, 131073)
            Else
                Return False
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sErr)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErr, False)
        End Try

    End Function

    ' *********************************************************************
    ' *********************************************************************
    Public Shared Function ForceForegroundWindow(ByVal hWnd As Int32) As Boolean

        ' Returns True at once if hWnd is already the foreground window, skipping the rest.
        Dim hTopThreadID As Int32
        Dim hNewThreadID As Int32
        Dim bRet As Int32

        Dim sErr As String = String.Empty

        Try
            If hWnd = GetForegroundWindow() Then
                Return True
            End If

            ' The thread ids of the current foreground window and the target are compared.
            ' SetForegroundWindow is called while the two input queues are attached when they
            ' differ.
            hTopThreadID = GetWindowThreadProcessId(GetForegroundWindow(), 0)
            hNewThreadID = GetWindowThreadProcessId(hWnd, 0)

            If hTopThreadID <> hNewThreadID Then
                ' The attach is always undone after SetForegroundWindow, so the two threads do not
                ' stay sharing input state.
                AttachThreadInput(hTopThreadID, hNewThreadID, 1)
                bRet = SetForegroundWindow(hWnd)
                AttachThreadInput(hTopThreadID, hNewThreadID, 0)
            Else
                bRet = SetForegroundWindow(hWnd)
            End If

            ' Show the window if it was minimized
            If IsIconic(hWnd) <> 0 Then
                ShowWindow(hWnd, 9)
            Else
                ShowWindow(hWnd, 5)
            End If

            ' Only SetForegroundWindow's result decides the return value; the ShowWindow outcome
            ' is ignored.
            Return CBool(bRet)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sErr)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErr, False)
        End Try

    End Function

    ' *********************************************************************
    ' *********************************************************************
    Private Const HWND_TOPMOST As Integer = -1
    ''' <summary>
    ''' These two constants are passed as the insert-after handle to SetWindowPosAPI to add or
    ''' remove topmost status.
    ''' </summary>
    Private Const HWND_NOTOPMOST As Integer = -2

    Public Shared Sub MakeWindowStayOnTop(ByVal hWnd As IntPtr, ByVal bOnTop As Boolean)

        Dim nFlags As Int32
        Dim sErr As String = String.Empty

        Try
            ' Hidden windows are left unchanged.
            If Not IsWindowVisible(hWnd) Then
                Exit Sub
            End If

            ' SWP_NOSIZE and SWP_NOMOVE keep the window's size and position, so the zero
            ' coordinates and sizes below are ignored and only the Z-order changes.
            nFlags = SWP_NOSIZE Or SWP_NOMOVE

            If bOnTop Then
                SetWindowPosAPI(hWnd.ToInt32, HWND_TOPMOST, 0, 0, 0, 0, nFlags)
            Else
                SetWindowPosAPI(hWnd.ToInt32, HWND_NOTOPMOST, 0, 0, 0, 0, nFlags)
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sErr)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErr, False)
        End Try

    End Sub

#Region "Color Functions"

    ' *********************************************************************
    ' *********************************************************************
    Public Function ReverseColorCOM(ByVal nColor As Int32) As Int32

        ' A COM-callable instance entry point that forwards to the shared ReverseColor.
        Dim sErr As String = String.Empty

        Try
            Return ReverseColor(nColor)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sErr)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErr, False)
        End Try

    End Function

    ' *********************************************************************
    ' *********************************************************************
    Public Shared Function ReverseColor(ByVal nColor As Int32) As Int32

        Dim nAlpha, nBlue, nGreen, nRed As Int32
        Dim sErr As String = String.Empty

        Try
            ' The top byte is saved and the colour is masked to its low 24 bits. This also makes a
            ' negative input non-negative before the division steps below.
            nAlpha = nColor And &HFF000000
            nColor = nColor And &HFFFFFF

            ' The value is treated as 0xRRGGBB: integer division by 65536 and 256 shifts each byte
            ' down, and Mod 256 isolates it.
            nRed = (nColor \ 65536) Mod 256
            nGreen = (nColor \ 256) Mod 256
            nBlue = (nColor \ 1) Mod 256

            ' The outer bytes swap and alpha is restored. For example, &H00112233 gives red 11,
            ' green 22 and blue 33, and the result is &H332211. Calling it twice returns the
            ' original value.
            Return ((nBlue * 65536) + (nGreen * 256) + nRed) Or nAlpha

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sErr)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErr, False)
        End Try

    End Function

#End Region

    ' *********************************************************************
    ' *********************************************************************
    Public Function GetBitmapSize(ByVal sBitmapPath As String, _
                                  ByRef nWidth As Integer, _
                                  ByRef nHeight As Integer) As Boolean

        ' Width and height are zeroed first, so every False return leaves both at 0.
        Dim sErr As String = String.Empty

        Try
            nWidth = 0
            nHeight = 0

            If Not File.Exists(sBitmapPath) Then
                Return False
            End If

            Dim oImage As Image
            Try
                ' An unreadable or non-image file returns False here instead of reaching the
                ' logging catch.
                oImage = Image.FromFile(sBitmapPath)
            Catch ex As Exception
                Return False
            End Try

            nWidth = oImage.Width
            nHeight = oImage.Height

            ' The image is disposed once its size is read, which releases the file that
            ' Image.FromFile keeps open.
            oImage.Dispose()

            Return True

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sErr)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErr, False)
        End Try

    End Function

#End Region

End Class
