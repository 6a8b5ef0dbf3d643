' Stands in for DAO (the Jet/Access COM data objects): DBEngine, Database and the enums, with the Jet SQL the suite
' passes translated for SQLite. An .mdb/.otd/.otp path is an SQLite file at that path. Only the members the suite calls.

Public Enum RecordsetTypeEnum
    dbOpenTable = 1
    dbOpenDynaset = 2
    dbOpenSnapshot = 4
    dbOpenForwardOnly = 8
End Enum

Public Enum RecordsetOptionEnum
    dbReadOnly = 4
    dbFailOnError = 128
    dbForwardOnly = 256
End Enum

Public Enum LockTypeEnum
    dbPessimistic = 2
End Enum

Public Enum DataTypeEnum
    dbBoolean = 1
    dbByte = 2
    dbInteger = 3
    dbLong = 4
    dbCurrency = 5
    dbSingle = 6
    dbDouble = 7
    dbDate = 8
    dbBinary = 9
    dbText = 10
    dbLongBinary = 11
    dbMemo = 12
    dbGUID = 15
End Enum

Public Enum UpdateTypeEnum
    dbUpdateRegular = 1
End Enum

Public Enum IdleEnum
    dbRefreshCache = 8
End Enum

Public Enum DatabaseTypeEnum
    dbVersion40 = 64
End Enum

''' <summary>The engine: opens, creates and compacts database files.</summary>
Public Class DBEngine
    Public Function OpenDatabase(ByVal Name As String, Optional ByVal Options As Object = Nothing, Optional ByVal [ReadOnly] As Object = Nothing, Optional ByVal Connect As Object = Nothing) As Database
        If Not File.Exists(Database.MapPath(Name)) Then Throw Database.DaoError(3024, "Could not find file '" & Name & "'.")
        Return New Database(Name, TypeOf [ReadOnly] Is Boolean AndAlso CBool([ReadOnly]))
    End Function

    Public Function CreateDatabase(ByVal Name As String, ByVal Locale As String, Optional ByVal Option1 As Object = Nothing) As Database
        If File.Exists(Database.MapPath(Name)) Then Throw Database.DaoError(3204, "Database already exists.")
        Return New Database(Name, False)
    End Function

    ''' <summary>Copies the file to its new name and rebuilds the copy; the destination must not exist.</summary>
    Public Sub CompactDatabase(ByVal SrcName As String, ByVal DstName As String, Optional ByVal DstLocale As Object = Nothing, Optional ByVal Options As Object = Nothing, Optional ByVal SrcLocale As Object = Nothing)
        If File.Exists(Database.MapPath(DstName)) Then Throw Database.DaoError(3204, "Database already exists.")
        File.Copy(Database.MapPath(SrcName), Database.MapPath(DstName))
        Dim oDB As New Database(DstName, False)
        oDB.Execute("VACUUM")
        oDB.Close()
    End Sub

    Public Sub Idle(Optional ByVal Action As Object = Nothing)
    End Sub
End Class

''' <summary>Jet's Left(text, n), which SQLite lacks (and where LEFT is a keyword).</summary>
<SqliteFunction(Name:="JETLEFT", Arguments:=2, FuncType:=FunctionType.Scalar)>
Friend Class JetLeft
    Inherits SqliteFunction
    Public Overrides Function Invoke(ByVal args() As Object) As Object
        If IsDBNull(args(0)) Then Return DBNull.Value
        Return Strings.Left(CStr(args(0)), CInt(args(1)))
    End Function
End Class

''' <summary>Jet's + on two columns: text joins text, numbers add, Null gives Null.</summary>
<SqliteFunction(Name:="JETPLUS", Arguments:=2, FuncType:=FunctionType.Scalar)>
Friend Class JetPlus
    Inherits SqliteFunction
    Public Overrides Function Invoke(ByVal args() As Object) As Object
        If IsDBNull(args(0)) OrElse IsDBNull(args(1)) Then Return DBNull.Value
        If TypeOf args(0) Is String AndAlso TypeOf args(1) Is String Then Return CStr(args(0)) & CStr(args(1))
        If TypeOf args(0) Is Long AndAlso TypeOf args(1) Is Long Then Return CLng(args(0)) + CLng(args(1))
        Return CDbl(args(0)) + CDbl(args(1))
    End Function
End Class

''' <summary>Jet's reading of text put in a date column: a date as Jet's SQL writes it ('1/1/1970') becomes a stored date.</summary>
<SqliteFunction(Name:="JETDATE", Arguments:=1, FuncType:=FunctionType.Scalar)>
Friend Class JetDate
    Inherits SqliteFunction
    Public Overrides Function Invoke(ByVal args() As Object) As Object
        Dim dValue As Date
        If TypeOf args(0) Is String AndAlso Not Regex.IsMatch(CStr(args(0)), "^\d{4}-") AndAlso
           Date.TryParse(CStr(args(0)), CultureInfo.GetCultureInfo("en-US"), DateTimeStyles.None, dValue) Then Return Database.FormatDate(dValue)
        Return args(0)
    End Function
End Class

Public Class DBEngineClass
    Inherits DBEngine
End Class

Public Class Field2Class
    Inherits Field
End Class

''' <summary>An open database file.</summary>
Public Class Database
    Friend Const QUERY_TABLE As String = "MSysDaoQueries", TABLE_TIMES As String = "MSysDaoTables"
    Friend moConn As SqliteConnection
    Friend mnChanges As Integer
    Private moTableDefs As TableDefs
    Private moQueryDefs As QueryDefs

    Shared Sub New()
        SqliteFunction.RegisterFunction(GetType(JetLeft))
        SqliteFunction.RegisterFunction(GetType(JetPlus))
        SqliteFunction.RegisterFunction(GetType(JetDate))
    End Sub

    Friend Sub New(ByVal sName As String, ByVal bReadOnly As Boolean)
        Me.Name = sName
        moConn = New SqliteConnection("Data Source=" & MapPath(sName) & CStr(IIf(bReadOnly, ";Read Only=True", "")))
        moConn.Open()
        Using oCmd As New SqliteCommand("PRAGMA synchronous=OFF", moConn)
            oCmd.ExecuteNonQuery()
        End Using
    End Sub

    Public ReadOnly Property Name As String
    Public ReadOnly Property RecordsAffected As Integer

    Public ReadOnly Property TableDefs() As TableDefs
        Get
            If moTableDefs Is Nothing Then moTableDefs = New TableDefs(Me)
            Return moTableDefs
        End Get
    End Property

    Public ReadOnly Property QueryDefs() As QueryDefs
        Get
            If moQueryDefs Is Nothing Then moQueryDefs = New QueryDefs(Me)
            Return moQueryDefs
        End Get
    End Property

    ''' <summary>A table name opens a table-type recordset unless a type is given; a query name or SQL a dynaset.</summary>
    Public Function OpenRecordset(ByVal Name As String, Optional ByVal Type As Object = Nothing, Optional ByVal Options As Object = Nothing, Optional ByVal LockEdit As Object = Nothing) As Recordset
        Dim eType As RecordsetTypeEnum = RecordsetTypeEnum.dbOpenDynaset
        If Type IsNot Nothing AndAlso Not TypeOf Type Is Reflection.Missing Then eType = CType(CInt(Type), RecordsetTypeEnum)
        If Not Regex.IsMatch(Name, "^\s*(SELECT|PARAMETERS|TRANSFORM)\b", RegexOptions.IgnoreCase) Then
            For Each oQD As QueryDef In QueryDefs
                If String.Compare(oQD.Name, Name, True) = 0 Then Return oQD.OpenRecordset(Type)
            Next
            If Type Is Nothing OrElse TypeOf Type Is Reflection.Missing Then eType = RecordsetTypeEnum.dbOpenTable
            Return New Recordset(Me, "SELECT * FROM [" & Name & "]", Nothing, eType, Options)
        End If
        If eType = RecordsetTypeEnum.dbOpenTable Then Throw DaoError(3219, "Invalid operation.")
        Return New Recordset(Me, Translate(Name, Nothing), Nothing, eType, Options)
    End Function

    ''' <summary>DROP TABLE of a linked table removes the link, as Jet does (TableDefs.Delete).</summary>
    Public Sub Execute(ByVal Query As String, Optional ByVal Options As Object = Nothing)
        Dim oLink As Match = Regex.Match(Query, "^\s*DROP\s+TABLE\s+\[?(\w+)\]?\s*$", RegexOptions.IgnoreCase)
        If oLink.Success AndAlso Exists(oLink.Groups(1).Value, True) Then TableDefs.Delete(oLink.Groups(1).Value) : Return
        _RecordsAffected = RunAction(Translate(Query, Nothing), Nothing, Options)
    End Sub

    ''' <summary>Runs a translated action query. Without dbFailOnError, rows that break a key are skipped as Jet does.</summary>
    Friend Function RunAction(ByVal sSQL As String, ByVal aoParams As IList(Of Object), ByVal oOptions As Object) As Integer
        If Not IsNumeric(oOptions) OrElse (CInt(oOptions) And RecordsetOptionEnum.dbFailOnError) = 0 Then
            sSQL = Regex.Replace(sSQL, "^\s*(INSERT|UPDATE)\b", "$1 OR IGNORE", RegexOptions.IgnoreCase)
        End If
        Dim asSQL As List(Of String) = SelectInto(sSQL, moConn)
        For n As Integer = 0 To asSQL.Count - 2
            Run(asSQL(n), Nothing)
        Next
        Return Run(asSQL(asSQL.Count - 1), aoParams)
    End Function

    ''' <summary>
    ''' A translated statement as SQLite's statements: SELECT * INTO makes the new table with the source's columns (read
    ''' on oConn), then fills it; another SELECT ... INTO uses CREATE TABLE AS; any other statement stays as it is.
    ''' </summary>
    Private Shared Function SelectInto(ByVal sSQL As String, ByVal oConn As Common.DbConnection) As List(Of String)
        Dim oInto As Match = Regex.Match(sSQL, "^SELECT\s+(.*?)\s+INTO\s+(\[[^\]]+\]|\w+)\s+(FROM\s+(\[[^\]]+\]|\w+).*)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        If oInto.Success AndAlso Regex.IsMatch(oInto.Groups(1).Value, "^(\[?\w+\]?\.)?\*$") Then
            Dim asColumns As New List(Of String)
            Using oCmd As Common.DbCommand = oConn.CreateCommand()
                oCmd.CommandText = "PRAGMA table_info([" & oInto.Groups(4).Value.Trim("["c, "]"c) & "])"
                Using oRd As Common.DbDataReader = oCmd.ExecuteReader()
                    Do While oRd.Read()
                        asColumns.Add("[" & CStr(oRd("name")) & "] " & CStr(oRd("type")))
                    Loop
                End Using
            End Using
            Return New List(Of String) From {"CREATE TABLE " & oInto.Groups(2).Value & " (" & String.Join(", ", asColumns) & ")",
                                             "INSERT INTO " & oInto.Groups(2).Value & " SELECT " & oInto.Groups(1).Value & " " & oInto.Groups(3).Value}
        ElseIf oInto.Success Then
            Return New List(Of String) From {"CREATE TABLE " & oInto.Groups(2).Value & " AS SELECT " & oInto.Groups(1).Value & " " & oInto.Groups(3).Value}
        End If
        Return New List(Of String) From {sSQL}
    End Function

    Public Function CreateTableDef(Optional ByVal Name As Object = Nothing, Optional ByVal Attributes As Object = Nothing, Optional ByVal SourceTableName As Object = Nothing, Optional ByVal Connect As Object = Nothing) As TableDef
        Dim oTD As New TableDef
        If TypeOf Name Is String Then oTD.Name = CStr(Name)
        If TypeOf SourceTableName Is String Then oTD.SourceTableName = CStr(SourceTableName)
        If TypeOf Connect Is String Then oTD.Connect = CStr(Connect)
        Return oTD
    End Function

    ''' <summary>A named query definition is stored in the file at once; the name must be new.</summary>
    Public Function CreateQueryDef(Optional ByVal Name As Object = Nothing, Optional ByVal SQLText As Object = Nothing) As QueryDef
        Dim oQD As New QueryDef(Me, CStr(IIf(TypeOf Name Is String, Name, "")), CStr(IIf(TypeOf SQLText Is String, SQLText, "")))
        If oQD.Name.Length > 0 Then QueryDefs.Append(oQD)
        Return oQD
    End Function

    Public Sub Close()
        If moConn IsNot Nothing Then moConn.Dispose()
        moConn = Nothing
    End Sub

#Region "SQLite access"
    ''' <summary>Runs translated SQL with @pN parameters; schema changes drop the cached TableDefs.</summary>
    Friend Function Run(ByVal sSQL As String, ByVal aoParams As IList(Of Object)) As Integer
        If moConn Is Nothing Then Throw DaoError(3420, "Object invalid or no longer set.")
        Dim asPost As New List(Of String)
        sSQL = TranslateCreate(sSQL, asPost)
        Try
            Using oCmd As SqliteCommand = Command(sSQL, aoParams)
                Run = oCmd.ExecuteNonQuery()
            End Using
            For Each s As String In asPost
                Using oCmd As SqliteCommand = Command(s, Nothing)
                    oCmd.ExecuteNonQuery()
                End Using
            Next
        Catch ex As SqliteException
            Throw DaoError(3000, ex.Message)
        End Try
        mnChanges += 1
        If Regex.IsMatch(sSQL, "^\s*(CREATE|DROP|ALTER)\b", RegexOptions.IgnoreCase) Then moTableDefs = Nothing
        ' Each table's last change of design, which TableDef.LastUpdated reads.
        Dim oDesign As Match = Regex.Match(sSQL, "^\s*(CREATE|ALTER|DROP)\s+TABLE\s+(IF\s+NOT\s+EXISTS\s+)?(\[[^\]]+\]|\w+)", RegexOptions.IgnoreCase)
        If oDesign.Success AndAlso Not oDesign.Groups(3).Value.StartsWith("[MSysDao") Then
            Run("CREATE TABLE IF NOT EXISTS [" & TABLE_TIMES & "] ([Name] TEXT COLLATE NOCASE PRIMARY KEY, [LastUpdated] DATETIME)", Nothing)
            Run(CStr(IIf(oDesign.Groups(1).Value.ToUpperInvariant() = "DROP", "DELETE FROM [" & TABLE_TIMES & "] WHERE [Name] = @p0",
                         "INSERT OR REPLACE INTO [" & TABLE_TIMES & "] ([Name], [LastUpdated]) VALUES (@p0, @p1)")), {oDesign.Groups(3).Value.Trim("["c, "]"c), Date.Now})
        End If
    End Function

    Friend Function Command(ByVal sSQL As String, ByVal aoParams As IList(Of Object)) As SqliteCommand
        Command = New SqliteCommand(sSQL, moConn)
        If aoParams IsNot Nothing Then
            For n As Integer = 0 To aoParams.Count - 1
                Command.Parameters.AddWithValue("@p" & n, ToStore(aoParams(n)))
            Next
        End If
    End Function

    ''' <summary>Values as the file holds them: True as -1 like Jet, dates as sortable text.</summary>
    Friend Shared Function ToStore(ByVal oValue As Object) As Object
        If oValue Is Nothing Then Return DBNull.Value
        If TypeOf oValue Is Boolean Then Return CInt(IIf(CBool(oValue), -1, 0))
        If TypeOf oValue Is Date Then Return FormatDate(CDate(oValue))
        If TypeOf oValue Is [Enum] Then Return Convert.ToInt64(oValue)
        If TypeOf oValue Is Char Then Return CStr(oValue)
        Return oValue
    End Function

    Friend Shared Function FormatDate(ByVal dValue As Date) As String
        Return dValue.ToString(CStr(IIf(dValue.Millisecond = 0, "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd HH:mm:ss.fff")), CultureInfo.InvariantCulture)
    End Function

    Friend Shared Function MapPath(ByVal sPath As String) As String
        If Path.DirectorySeparatorChar = "/"c Then Return sPath.Replace("\"c, "/"c)
        Return sPath
    End Function

    ''' <summary>Errors as DAO raises them: Err.Number is the Jet number and HelpLink ends with it.</summary>
    Friend Shared Function DaoError(ByVal nNumber As Integer, ByVal sMessage As String) As COMException
        DaoError = New COMException(sMessage, &H800A0000 Or nNumber)
        DaoError.HelpLink = "jeterr40.chm#500" & nNumber
    End Function
#End Region

    ''' <summary>Whether the file has a table, or the session a temporary view (a linked table), of that name.</summary>
    Friend Function Exists(ByVal sName As String, Optional ByVal bTempView As Boolean = False) As Boolean
        Using oCmd As SqliteCommand = Command("SELECT COUNT(*) FROM " & CStr(IIf(bTempView, "sqlite_temp_master WHERE type = 'view'", "sqlite_master WHERE type = 'table'")) &
                                              " AND name = @p0 COLLATE NOCASE", {sName})
            Return CLng(oCmd.ExecuteScalar()) > 0
        End Using
    End Function

    ''' <summary>A table's indexes; the primary key's is named PrimaryKey as Jet names it.</summary>
    Friend Function IndexList(ByVal sTable As String) As List(Of Index)
        IndexList = New List(Of Index)
        Dim asPrimary As New List(Of String)
        Using oCmd As SqliteCommand = Command("PRAGMA table_info([" & sTable & "])", Nothing), oRd As SqliteDataReader = oCmd.ExecuteReader()
            Do While oRd.Read()
                If CLng(oRd("pk")) > 0 Then asPrimary.Add(CStr(oRd("name")))
            Loop
        End Using
        Using oCmd As SqliteCommand = Command("PRAGMA index_list([" & sTable & "])", Nothing), oRd As SqliteDataReader = oCmd.ExecuteReader()
            Do While oRd.Read()
                Dim bPrimary As Boolean = CStr(oRd("origin")) = "pk"
                Dim oIndex As New Index With {.Name = CStr(IIf(bPrimary, "PrimaryKey", Regex.Replace(CStr(oRd("name")), "^" & Regex.Escape(sTable) & "_", "", RegexOptions.IgnoreCase)))}
                Using oInfo As SqliteCommand = Command("PRAGMA index_info([" & CStr(oRd("name")) & "])", Nothing), oFields As SqliteDataReader = oInfo.ExecuteReader()
                    Do While oFields.Read()
                        oIndex.Fields.moItems.Add(New Field With {.Name = CStr(oFields("name"))})
                    Loop
                End Using
                IndexList.Add(oIndex)
                If bPrimary Then asPrimary.Clear()
            Loop
        End Using
        If asPrimary.Count > 0 Then
            Dim oKey As New Index With {.Name = "PrimaryKey"}
            oKey.Fields.moItems.AddRange(asPrimary.Select(Function(s) New Field With {.Name = s}))
            IndexList.Add(oKey)
        End If
    End Function

    ''' <summary>The names of the tables and of their columns, which a query's [names] may refer to.</summary>
    Friend Function KnownNames() As HashSet(Of String)
        KnownNames = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For Each oTable As TableDef In TableDefs
            KnownNames.Add(oTable.Name)
            For Each oField As Field In oTable.Fields
                KnownNames.Add(oField.Name)
            Next
        Next
    End Function

#Region "Jet SQL"
    Private Shared ReadOnly masFunctions As String() = {"UCASE", "UPPER", "LCASE", "LOWER", "MID", "SUBSTR", "LEN", "LENGTH", "NZ", "IFNULL", "FIX", "TRUNC", "LEFT", "JETLEFT"}

    ''' <summary>
    ''' Jet SQL to SQLite: drops a PARAMETERS clause, turns the named parameters into @pN (in the order of asParams),
    ''' "..." strings into '...', #dates# into text, True into -1, &amp; into ||, LIKE wildcards * and ? into % and _,
    ''' DELETE * and SELECT TOP n into their SQLite forms.
    ''' </summary>
    Friend Shared Function Translate(ByVal sSQL As String, ByVal asParams As IList(Of String)) As String
        Dim oOut As New System.Text.StringBuilder
        Dim sLastWord As String = ""
        Dim sLimit As String = ""
        sSQL = Regex.Replace(sSQL.Trim().TrimEnd(";"c).Trim(), "^PARAMETERS\b[^;]*;\s*", "", RegexOptions.IgnoreCase)
        ' Jet's DELETE [A].* FROM [A] INNER/LEFT JOIN ... deletes the rows of A the join selects.
        Dim oDeleteJoin As Match = Regex.Match(sSQL, "^DELETE\s+(\[[^\]]+\]|\w+)\.\*\s+FROM\s+(\[[^\]]+\]|\w+)\s+((?:INNER|LEFT)\s+JOIN\s.*)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        If oDeleteJoin.Success Then
            sSQL = "DELETE FROM " & oDeleteJoin.Groups(2).Value & " WHERE rowid IN (SELECT " & oDeleteJoin.Groups(1).Value & ".rowid FROM " & oDeleteJoin.Groups(2).Value & " " & oDeleteJoin.Groups(3).Value & ")"
        End If
        sSQL = Regex.Replace(sSQL, "^DELETE\s+(\[?\w+\]?\.)?\*\s+FROM\b", "DELETE FROM", RegexOptions.IgnoreCase)
        sSQL = Regex.Replace(sSQL, "\bDISTINCTROW\b", "DISTINCT", RegexOptions.IgnoreCase)
        ' Jet's UPDATE A, B SET A.x = B.y WHERE ... is SQLite's UPDATE A SET x = B.y FROM B WHERE ...
        Dim oJoin As Match = Regex.Match(sSQL, "^UPDATE\s+(\[[^\]]+\]|\w+)\s*,\s*(\[[^\]]+\]|\w+)\s+SET\s+(\[[^\]]+\]|\w+)\.(.*?)\s+WHERE\s+(.*)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        If oJoin.Success Then
            Dim sOther As String = CStr(IIf(String.Compare(oJoin.Groups(3).Value, oJoin.Groups(1).Value, True) = 0, oJoin.Groups(2).Value, oJoin.Groups(1).Value))
            sSQL = "UPDATE " & oJoin.Groups(3).Value & " SET " & Regex.Replace(oJoin.Groups(4).Value, ",\s*" & Regex.Escape(oJoin.Groups(3).Value) & "\.", ", ", RegexOptions.IgnoreCase) &
                   " FROM " & sOther & " WHERE " & oJoin.Groups(5).Value
        End If
        Dim oTop As Match = Regex.Match(sSQL, "^SELECT\s+(DISTINCT\s+)?TOP\s+(\d+)\s+", RegexOptions.IgnoreCase)
        If oTop.Success Then
            sSQL = "SELECT " & oTop.Groups(1).Value & sSQL.Substring(oTop.Length)
            sLimit = " LIMIT " & oTop.Groups(2).Value
        End If
        Dim i As Integer = 0
        Do While i < sSQL.Length
            Dim c As Char = sSQL(i)
            If c = "'"c OrElse c = """"c Then
                Dim j As Integer = i + 1
                Dim sText As New System.Text.StringBuilder
                Do While j < sSQL.Length
                    If sSQL(j) = c Then
                        If j + 1 < sSQL.Length AndAlso sSQL(j + 1) = c Then
                            sText.Append(c) : j += 2 : Continue Do
                        End If
                        Exit Do
                    End If
                    sText.Append(sSQL(j)) : j += 1
                Loop
                Dim sValue As String = sText.ToString()
                If sLastWord = "LIKE" Then sValue = sValue.Replace("*"c, "%"c).Replace("?"c, "_"c)
                oOut.Append("'").Append(sValue.Replace("'", "''")).Append("'")
                i = j + 1
            ElseIf c = "["c AndAlso sSQL.IndexOf("]"c, i) > i Then
                Dim j As Integer = sSQL.IndexOf("]"c, i)
                oOut.Append(Placeholder(sSQL.Substring(i + 1, j - i - 1), asParams, sSQL.Substring(i, j - i + 1)))
                sLastWord = ""
                i = j + 1
            ElseIf c = "#"c AndAlso sSQL.IndexOf("#"c, i + 1) > i Then
                Dim j As Integer = sSQL.IndexOf("#"c, i + 1)
                oOut.Append("'").Append(FormatDate(Date.Parse(sSQL.Substring(i + 1, j - i - 1), CultureInfo.GetCultureInfo("en-US")))).Append("'")
                i = j + 1
            ElseIf Char.IsLetter(c) OrElse c = "_"c Then
                Dim j As Integer = i
                Do While j < sSQL.Length AndAlso (Char.IsLetterOrDigit(sSQL(j)) OrElse sSQL(j) = "_"c)
                    j += 1
                Loop
                Dim sWord As String = sSQL.Substring(i, j - i)
                sLastWord = sWord.ToUpperInvariant()
                Dim nFunction As Integer = Array.IndexOf(masFunctions, sLastWord)
                If (i = 0 OrElse sSQL(i - 1) <> "."c) AndAlso (sLastWord = "TRUE" OrElse sLastWord = "FALSE") Then
                    oOut.Append(IIf(sLastWord = "TRUE", "-1", "0"))
                ElseIf nFunction >= 0 AndAlso nFunction Mod 2 = 0 AndAlso sSQL.Substring(j).TrimStart().StartsWith("(") Then
                    oOut.Append(masFunctions(nFunction + 1))
                Else
                    oOut.Append(Placeholder(sWord, asParams, sWord))
                End If
                i = j
            Else
                If c = "&"c Then oOut.Append("||") Else oOut.Append(c)
                If Not Char.IsWhiteSpace(c) Then sLastWord = ""
                i += 1
            End If
        Loop
        ' A + between columns goes to JETPLUS, which joins text as Jet does (SQLite's + only adds).
        Const COLUMN As String = "(\[[^\]]+\](?:\.\[[^\]]+\])?)"
        Return Regex.Replace(oOut.ToString(), "(?<![*/\-]\s*)" & COLUMN & "((?:\s*\+\s*" & COLUMN & ")+)(?!\s*[*/^])",
                             Function(m) m.Groups(3).Captures.Cast(Of Capture)().Aggregate(m.Groups(1).Value, Function(a, c) "JETPLUS(" & a & ", " & c.Value & ")")) & sLimit
    End Function

    ''' <summary>
    ''' Jet SQL as SQLite runs it, for other connections to the same files (OSUtility's CADOConnection under Mono):
    ''' the statements to run, joined by ";". The names in asParams (Jet's parameters) are made @p0, @p1... in their
    ''' order; a SELECT * INTO reads its source's columns on oConn.
    ''' </summary>
    Public Shared Function JetToSqlite(ByVal sSQL As String, ByVal asParams As IList(Of String), Optional ByVal oConn As Common.DbConnection = Nothing) As String
        Dim asOut As New List(Of String)
        For Each sStatement As String In SelectInto(Translate(sSQL, asParams), oConn)
            Dim asPost As New List(Of String)
            asOut.Add(TranslateCreate(sStatement, asPost))
            asOut.AddRange(asPost)
        Next
        Return String.Join("; ", asOut)
    End Function

    ''' <summary>Makes Jet's functions (JETLEFT, JETPLUS, JETDATE) known to the SQLite connections opened after this call.</summary>
    Public Shared Sub RegisterJetFunctions()
        ' The Shared Sub New has registered them once this runs.
    End Sub

    Private Shared Function Placeholder(ByVal sName As String, ByVal asParams As IList(Of String), ByVal sAsIs As String) As String
        If asParams IsNot Nothing Then
            For n As Integer = 0 To asParams.Count - 1
                If String.Compare(asParams(n), sName, True) = 0 Then Return "@p" & n
            Next
        End If
        Return sAsIs
    End Function

    ''' <summary>The index's name in the file: its table's and its own (SQLite's index names are the file's, Jet's the table's).</summary>
    Private Shared Function IndexName(ByVal sTable As String, ByVal sIndex As String) As String
        Return "[" & sTable.Trim("["c, "]"c) & "_" & sIndex.Trim("["c, "]"c) & "]"
    End Function

    ''' <summary>
    ''' CREATE TABLE and ALTER TABLE ADD: text columns compare without case as in Jet; a COUNTER column loses NOT NULL
    ''' and an insert trigger (in asPost) numbers it; a date column gets triggers that store text as Jet's dates (JETDATE).
    ''' CREATE INDEX loses Jet's WITH options; DROP INDEX name ON table drops the index by its name in the file.
    ''' </summary>
    Private Shared Function TranslateCreate(ByVal sSQL As String, ByVal asPost As List(Of String)) As String
        Dim oDrop As Match = Regex.Match(sSQL, "^\s*DROP\s+INDEX\s+(\[[^\]]+\]|\w+)\s+ON\s+(\[[^\]]+\]|\w+)\s*$", RegexOptions.IgnoreCase)
        If oDrop.Success Then Return "DROP INDEX " & IndexName(oDrop.Groups(2).Value, oDrop.Groups(1).Value)
        ' An index is named after its table and its name.
        Dim oIndex As Match = Regex.Match(sSQL, "^(\s*CREATE\s+(?:UNIQUE\s+)?INDEX\s+)(\[[^\]]+\]|\w+)(\s+ON\s+(\[[^\]]+\]|\w+)\s*\(.*?\))(?:\s*WITH\b.*|\s*;?\s*)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        If oIndex.Success Then Return oIndex.Groups(1).Value & IndexName(oIndex.Groups(4).Value, oIndex.Groups(2).Value) & oIndex.Groups(3).Value
        ' SQLite adds no constraint to a table: a primary key or unique constraint becomes a unique index named after
        ' the table and the constraint.
        Dim oKey As Match = Regex.Match(sSQL, "^\s*ALTER\s+TABLE\s+(\[[^\]]+\]|\w+)\s+ADD\s+CONSTRAINT\s+(\[[^\]]+\]|\w+)\s+(?:PRIMARY\s+KEY|UNIQUE)\s*(\(.*\))\s*$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        If oKey.Success Then Return "CREATE UNIQUE INDEX " & IndexName(oKey.Groups(1).Value, oKey.Groups(2).Value) & " ON " & oKey.Groups(1).Value & " " & oKey.Groups(3).Value
        Dim oAdd As Match = Regex.Match(sSQL, "^(\s*ALTER\s+TABLE\s+(\[[^\]]+\]|\w+)\s+ADD\s+(?:COLUMN\s+)?)(?!CONSTRAINT|PRIMARY)(.*)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        If oAdd.Success Then ' SQLite adds a NOT NULL column only with a default: the rows it is added to hold the type's empty value
            Dim sDate As String = Nothing
            Dim sAdd As String = oAdd.Groups(1).Value & ColumnDef(oAdd.Groups(3).Value, Nothing, sDate, True)
            AddDateTriggers(oAdd.Groups(2).Value.Trim("["c, "]"c), sDate, asPost)
            Return sAdd
        End If
        ' A column's type binds no values in SQLite, so changing it (as TEXT to MEMO) has nothing to do.
        If Regex.IsMatch(sSQL, "^\s*ALTER\s+TABLE\s+(\[[^\]]+\]|\w+)\s+ALTER\s+COLUMN\b", RegexOptions.IgnoreCase) Then Return "SELECT 0"
        Dim oCreate As Match = Regex.Match(sSQL, "^\s*CREATE\s+TABLE\s+(\[[^\]]+\]|\w+)\s*\((.*)\)\s*$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        If Not oCreate.Success Then Return sSQL
        Dim asParts As New List(Of String)
        Dim nDepth, nStart As Integer
        Dim sBody As String = oCreate.Groups(2).Value
        Dim sTable As String = oCreate.Groups(1).Value.Trim("["c, "]"c)
        For n As Integer = 0 To sBody.Length
            If n = sBody.Length OrElse (sBody(n) = ","c AndAlso nDepth = 0) Then
                Dim sCounter As String = Nothing, sDate As String = Nothing
                asParts.Add(ColumnDef(sBody.Substring(nStart, n - nStart), sCounter, sDate))
                AddDateTriggers(sTable, sDate, asPost)
                If sCounter IsNot Nothing Then
                    asPost.Add("CREATE TRIGGER [" & sTable & "_" & sCounter & "_COUNTER] AFTER INSERT ON [" & sTable & "] WHEN NEW.[" & sCounter & "] IS NULL BEGIN " &
                               "UPDATE [" & sTable & "] SET [" & sCounter & "] = (SELECT IFNULL(MAX([" & sCounter & "]), 0) + 1 FROM [" & sTable & "]) WHERE rowid = NEW.rowid; END")
                End If
                nStart = n + 1
            ElseIf sBody(n) = "("c Then
                nDepth += 1
            ElseIf sBody(n) = ")"c Then
                nDepth -= 1
            End If
        Next
        Return "CREATE TABLE " & oCreate.Groups(1).Value & " (" & String.Join(",", asParts) & ")"
    End Function

    ''' <summary>After an insert, and an update of the column, text that JETDATE reads as a date is stored as one.</summary>
    Private Shared Sub AddDateTriggers(ByVal sTable As String, ByVal sColumn As String, ByVal asPost As List(Of String))
        If sColumn Is Nothing Then Return
        For Each sEvent As String In {"INSERT", "UPDATE"}
            asPost.Add("CREATE TRIGGER [" & sTable & "_" & sColumn & "_" & sEvent & "_DATE] AFTER " & sEvent & CStr(IIf(sEvent = "UPDATE", " OF [" & sColumn & "]", "")) &
                       " ON [" & sTable & "] WHEN JETDATE(NEW.[" & sColumn & "]) IS NOT NEW.[" & sColumn & "] BEGIN " &
                       "UPDATE [" & sTable & "] SET [" & sColumn & "] = JETDATE(NEW.[" & sColumn & "]) WHERE rowid = NEW.rowid; END")
        Next
    End Sub

    Private Shared Function ColumnDef(ByVal sDef As String, ByRef sCounter As String, ByRef sDate As String, Optional ByVal bAdded As Boolean = False) As String
        Dim oColumn As Match = Regex.Match(sDef, "^(\s*(\[[^\]]+\]|\w+)\s+)(\w+)(\s*\([\d\s,]*\))?(.*)$", RegexOptions.Singleline)
        If Not oColumn.Success OrElse Regex.IsMatch(oColumn.Groups(2).Value, "^(CONSTRAINT|PRIMARY|UNIQUE|FOREIGN|CHECK)$", RegexOptions.IgnoreCase) Then Return sDef
        Dim sType As String = oColumn.Groups(3).Value.ToUpperInvariant()
        Dim sRest As String = oColumn.Groups(5).Value
        ' A required column with no default gets the type's empty value as one: Jet's No for a Yes/No column left out of an
        ' insert, and the value of the rows a required column is added to.
        If Not sRest.ToUpperInvariant().Contains("DEFAULT") AndAlso sType <> "COUNTER" AndAlso sType <> "AUTOINCREMENT" AndAlso sType <> "IDENTITY" AndAlso
           (FieldType(sType) = DataTypeEnum.dbBoolean OrElse (bAdded AndAlso Regex.IsMatch(sRest, "\bNOT\s+NULL\b", RegexOptions.IgnoreCase))) Then
            sRest &= CStr(IIf(FieldType(sType) = DataTypeEnum.dbText OrElse FieldType(sType) = DataTypeEnum.dbMemo, " DEFAULT ('')", " DEFAULT (0)"))
        End If
        If FieldType(sType) = DataTypeEnum.dbDate Then sDate = oColumn.Groups(2).Value.Trim("["c, "]"c)
        If sType = "COUNTER" OrElse sType = "AUTOINCREMENT" OrElse sType = "IDENTITY" Then
            sCounter = oColumn.Groups(2).Value.Trim("["c, "]"c)
            sRest = Regex.Replace(sRest, "\bNOT\s+NULL\b", "", RegexOptions.IgnoreCase)
        ElseIf FieldType(sType) = DataTypeEnum.dbText OrElse FieldType(sType) = DataTypeEnum.dbMemo Then
            ' Text keeps text affinity (MEMO alone would turn '2.0' into 2): MEMO becomes its synonym LONGTEXT.
            If Not Regex.IsMatch(sType, "CHAR|CLOB|TEXT") Then sType = CStr(IIf(FieldType(sType) = DataTypeEnum.dbMemo, "LONGTEXT", "TEXT"))
            Return oColumn.Groups(1).Value & sType & oColumn.Groups(4).Value & " COLLATE NOCASE" & sRest
        End If
        Return oColumn.Groups(1).Value & oColumn.Groups(3).Value & oColumn.Groups(4).Value & sRest
    End Function

    ''' <summary>The DAO type of a declared column type (the Jet names; SQLite's own for expressions).</summary>
    Friend Shared Function FieldType(ByVal sDeclared As String) As DataTypeEnum
        Select Case Regex.Replace(sDeclared.ToUpperInvariant(), "\(.*$", "").Trim()
            Case "BIT", "YESNO", "LOGICAL", "BOOLEAN", "BOOL" : Return DataTypeEnum.dbBoolean
            Case "BYTE", "TINYINT" : Return DataTypeEnum.dbByte
            Case "SHORT", "SMALLINT" : Return DataTypeEnum.dbInteger
            Case "LONG", "INT", "INTEGER", "COUNTER", "AUTOINCREMENT", "IDENTITY" : Return DataTypeEnum.dbLong
            Case "CURRENCY", "MONEY" : Return DataTypeEnum.dbCurrency
            Case "SINGLE", "REAL", "FLOAT4" : Return DataTypeEnum.dbSingle
            Case "DOUBLE", "FLOAT", "NUMBER", "NUMERIC", "DECIMAL" : Return DataTypeEnum.dbDouble
            Case "DATETIME", "DATE", "TIME", "TIMESTAMP" : Return DataTypeEnum.dbDate
            Case "BINARY", "VARBINARY" : Return DataTypeEnum.dbBinary
            Case "LONGBINARY", "IMAGE", "OLEOBJECT", "GENERAL", "BLOB" : Return DataTypeEnum.dbLongBinary
            Case "MEMO", "LONGTEXT", "LONGCHAR", "NOTE", "NTEXT" : Return DataTypeEnum.dbMemo
            Case "GUID", "UNIQUEIDENTIFIER" : Return DataTypeEnum.dbGUID
            Case "" : Return 0
            Case Else : Return DataTypeEnum.dbText
        End Select
    End Function

    Friend Shared Function TypeName(ByVal eType As DataTypeEnum, ByVal nSize As Integer) As String
        Select Case eType
            Case DataTypeEnum.dbBoolean : Return "BIT"
            Case DataTypeEnum.dbByte : Return "BYTE"
            Case DataTypeEnum.dbInteger : Return "SHORT"
            Case DataTypeEnum.dbLong : Return "LONG"
            Case DataTypeEnum.dbCurrency : Return "CURRENCY"
            Case DataTypeEnum.dbSingle : Return "SINGLE"
            Case DataTypeEnum.dbDouble : Return "DOUBLE"
            Case DataTypeEnum.dbDate : Return "DATETIME"
            Case DataTypeEnum.dbBinary : Return "BINARY"
            Case DataTypeEnum.dbLongBinary : Return "LONGBINARY"
            Case DataTypeEnum.dbMemo : Return "MEMO"
            Case DataTypeEnum.dbGUID : Return "GUID"
            Case Else : Return "TEXT(" & CStr(IIf(nSize > 0, nSize, 255)) & ")"
        End Select
    End Function

    ''' <summary>A value read from the file as the DAO type of its column.</summary>
    Friend Shared Function FromStore(ByVal oValue As Object, ByVal eType As DataTypeEnum) As Object
        If oValue Is Nothing OrElse IsDBNull(oValue) Then Return DBNull.Value
        Select Case eType
            Case DataTypeEnum.dbBoolean : Return CDbl(oValue) <> 0
            Case DataTypeEnum.dbByte : Return CByte(oValue)
            Case DataTypeEnum.dbInteger : Return CShort(oValue)
            Case DataTypeEnum.dbLong : Return CInt(oValue)
            Case DataTypeEnum.dbCurrency : Return CDec(oValue)
            Case DataTypeEnum.dbSingle : Return CSng(oValue)
            Case DataTypeEnum.dbDouble : Return CDbl(oValue)
            Case DataTypeEnum.dbDate : If TypeOf oValue Is String Then Return Date.Parse(CStr(oValue), CultureInfo.InvariantCulture) Else Return CDate(oValue)
            Case DataTypeEnum.dbText, DataTypeEnum.dbMemo : If TypeOf oValue Is Byte() Then Return oValue Else Return CStr(oValue)
            Case 0 : If TypeOf oValue Is Long AndAlso Math.Abs(CLng(oValue)) <= Integer.MaxValue Then Return CInt(oValue)
        End Select
        Return oValue
    End Function
#End Region
End Class
