Imports EldeLin

''' <summary>
''' The type the members keep Err.Number in while logging.
''' </summary>
Friend Enum VbErrors
    vbErrNone = 0
End Enum

Partial Public Class CADOConnection
    Implements IDisposable

    Private moConnection As Common.DbConnection
    ''' <summary>
    ''' Makes the commands, adapters and reader connections for moConnection's provider.
    ''' </summary>
    Private moFactory As Common.DbProviderFactory
    ''' <summary>
    ''' Mono has no OLE DB (its OleDb classes only throw). There a Jet connection string opens the
    ''' same file through SQLite, the store the DAO stand-in writes; elsewhere OLE DB is used as is.
    ''' </summary>
    Private Shared ReadOnly mbNoOleDb As Boolean = (Type.GetType("Mono.Runtime") IsNot Nothing)
    Private mbExternalConnection As Boolean

    ''' <summary>
    ''' Filled by FormatDSNSQL in the order server, catalog, user, password, application name.
    ''' Persist Security Info=True keeps the password in ConnectionString after Open, so connections
    ''' created from that string later, as in GetDataReader, still carry it.
    ''' </summary>
    Private Const msDSN_SQL As String = "Provider=SQLOLEDB;Network Library=DBNETLIB;Data Source={0};Initial Catalog={1};User ID={2};Password={3};Persist Security Info=True;Connect Timeout=15;Application Name={4};"
    ''' <summary>
    ''' Filled by FormatDSNJET with the file path only. Mode=Share Deny None lets other connections
    ''' open the same file. CopyTable builds the same text inline, so a change here does not reach
    ''' it.
    ''' </summary>
    Private Const msDSN_JET As String = "Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source={0}"


#Region "Constructor - Destructor Functions"

    Public ReadOnly Property Connection() As Common.DbConnection
        Get
            Dim hr As VbErrors
            Dim sErrStack As String = String.Empty

            ' The exception filter runs before the stack unwinds and receives the native exception
            ' pointers. When it accepts, the error is logged and the member ends without a Return,
            ' so it yields the type default (Nothing, 0 or False). Every member below follows the
            ' same pattern.
            Try
                Connection = moConnection

            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErrStack)
                hr = Err.Number
                LogError(ex, hr, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrStack)
            End Try
        End Get
    End Property


    Public ReadOnly Property Database() As String
        Get
            Dim hr As VbErrors
            Dim sErrStack As String = String.Empty

            Try
                Database = moConnection.Database

            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErrStack)
                hr = Err.Number
                LogError(ex, hr, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrStack)
            End Try
        End Get
    End Property


    <Obsolete("Remove this function after DAO is not used anymore.")> _
    Public ReadOnly Property Name() As String
        Get
            Dim hr As VbErrors
            Dim sErrStack As String = String.Empty

            Try
                Name = moConnection.Database

            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErrStack)
                hr = Err.Number
                LogError(ex, hr, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrStack)
            End Try
        End Get
    End Property


    Public ReadOnly Property State() As ConnectionState
        Get
            Dim hr As VbErrors
            Dim sErrStack As String = String.Empty

            Try
                State = moConnection.State

            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErrStack)
                hr = Err.Number
                LogError(ex, hr, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrStack)
            End Try
        End Get
    End Property


    ''' <summary>
    ''' With oConnection given, that caller-owned connection is used and the connection string and
    ''' password are ignored; Close and Dispose then leave it alone. With neither given,
    ''' moConnection stays Nothing and every later call fails.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(ByVal sConnectionString As String)
        Init(sConnectionString, Nothing, Nothing)
    End Sub

    Public Sub New(ByVal sConnectionString As String, ByVal sPassWord As String)
        Init(sConnectionString, sPassWord, Nothing)
    End Sub

    Public Sub New(ByVal oConnection As Common.DbConnection)
        Init(Nothing, Nothing, oConnection)
    End Sub

    Private Sub Init(ByVal sConnectionString As String, ByVal sPassWord As String, ByVal oConnection As Common.DbConnection)
        'Initialize the connection object
        Try

            ' Any non-Nothing password is added as the Jet database password key, an empty one
            ' included.
            If Not sPassWord Is Nothing Then
                'Jet Database here.
                sConnectionString &= (";Jet OLEDB:Database Password=" & sPassWord & ";")
            End If

            If Not oConnection Is Nothing Then
                moConnection = oConnection
                mbExternalConnection = True
                If TypeOf oConnection Is OleDb.OleDbConnection Then
                    moFactory = OleDb.OleDbFactory.Instance
                Else
                    moFactory = Common.DbProviderFactories.GetFactory(oConnection)
                End If

            ElseIf Not sConnectionString Is Nothing Then
                moConnection = NewConnection(sConnectionString)
            End If

        Catch oEx As OleDb.OleDbException
            DumpException(oEx, HidePassword(sConnectionString))

            Throw oEx
        End Try
    End Sub


    ''' <summary>
    ''' The connection must not already be open; OleDbConnection.Open throws
    ''' InvalidOperationException on an open connection.
    ''' </summary>
    Public Sub Open()
        Dim hr As VbErrors
        Dim sErrStack As String = String.Empty

        ' The inner handler logs the provider error details and rethrows. The outer filter then
        ' decides whether the error is logged and swallowed.
        Try
            Try
                TraceInfo("CADOConnection.Open(). ConnectionString=" & HidePassword(moConnection.ConnectionString))
                moConnection.Open()

            Catch oEx As OleDb.OleDbException
                DumpException(oEx)

                Throw oEx
            End Try

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErrStack)
            hr = Err.Number
            LogError(ex, hr, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrStack)
        End Try
    End Sub


    Public Sub Open(ByVal sConnectionString As String)
        Dim hr As VbErrors
        Dim sErrStack As String = String.Empty

        Try
            Try
                ' ConnectionString can only be set while the connection is closed.
                If moConnection Is Nothing Then
                    moConnection = NewConnection(sConnectionString)
                Else
                    moConnection.ConnectionString = ProviderConnectionString(sConnectionString)
                End If
                TraceInfo("CADOConnection.Open(). ConnectionString=" & HidePassword(moConnection.ConnectionString))
                moConnection.Open()

            Catch oEx As OleDb.OleDbException
                DumpException(oEx, HidePassword(sConnectionString))

                Throw oEx
            End Try

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErrStack)
            hr = Err.Number
            LogError(ex, hr, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrStack)
        End Try      'Open the database
    End Sub


    Public Sub Close()
        Dim hr As VbErrors
        Dim sErrStack As String = String.Empty

        Try
            Try
                ' A caller-supplied connection stays open for its owner to close.
                If Not mbExternalConnection Then
                    moConnection.Close()
                End If

            Catch oEx As OleDb.OleDbException
                DumpException(oEx)

                Throw oEx
            End Try

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErrStack)
            hr = Err.Number
            LogError(ex, hr, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrStack)
        End Try
    End Sub


    ''' <summary>
    ''' Strips both password keys before a connection string is traced or logged. A string the
    ''' builder cannot parse comes back empty, so none of it is logged. Null or empty input comes
    ''' back unchanged.
    ''' </summary>
    Private Function NewConnection(ByVal sConnectionString As String) As Common.DbConnection
        If mbNoOleDb Then
            dao.Database.RegisterJetFunctions()
            moFactory = Common.DbProviderFactories.GetFactory("Mono.Data.Sqlite")
        Else
            moFactory = OleDb.OleDbFactory.Instance
        End If
        NewConnection = moFactory.CreateConnection()
        NewConnection.ConnectionString = ProviderConnectionString(sConnectionString)
    End Function

    ''' <summary>
    ''' Without OLE DB only the file of the connection string is kept, with forward slashes for
    ''' the native library; as with Jet, a missing file is an error rather than a new database.
    ''' </summary>
    Private Shared Function ProviderConnectionString(ByVal sConnectionString As String) As String
        If Not mbNoOleDb Then Return sConnectionString
        Dim oBuilder As New Common.DbConnectionStringBuilder()
        oBuilder.ConnectionString = sConnectionString
        Return "Data Source=" & Replace(CStr(oBuilder("Data Source")), "\", "/") & ";FailIfMissing=True"
    End Function

    ''' <summary>
    ''' Returns the message for an argument that is Nothing, or Nothing when it is set.
    ''' </summary>
    Private Shared Function VerifyNonNullReference(ByVal sName As String, ByVal oValue As Object) As String
        If oValue Is Nothing Then Return sName & " must not be Nothing."
        Return Nothing
    End Function

    ''' <summary>
    ''' Without OLE DB the Jet SQL is put in SQLite's terms as the DAO stand-in does (Jet DDL included).
    ''' </summary>
    Private Shared Function NewCommand(ByVal sSQL As String, ByVal oConn As Common.DbConnection, ByVal oTransaction As Common.DbTransaction) As Common.DbCommand
        NewCommand = oConn.CreateCommand()
        NewCommand.CommandText = CStr(IIf(mbNoOleDb, dao.Database.JetToSqlite(sSQL, Nothing, oConn), sSQL))
        NewCommand.Transaction = oTransaction
    End Function

    ''' <summary>
    ''' OLE DB schema rowsets; other providers answer the same-named collection (Tables, Columns),
    ''' whose restrictions come in the same order (catalog, schema, table, type or column).
    ''' </summary>
    Public Function GetSchemaTable(ByVal oSchema As Guid, ByVal sCollection As String, ByVal aosRestrictions() As Object) As DataTable
        If TypeOf moConnection Is OleDb.OleDbConnection Then
            Return CType(moConnection, OleDb.OleDbConnection).GetOleDbSchemaTable(oSchema, aosRestrictions)
        End If
        ' The key's columns are those SQLite's column schema marks as primary key.
        If sCollection Is Nothing AndAlso oSchema = OleDb.OleDbSchemaGuid.Primary_Keys Then
            Dim dtKeys As DataTable = GetSchemaTable(OleDb.OleDbSchemaGuid.Columns, "Columns", {Nothing, Nothing, aosRestrictions(2), Nothing})
            For Each oRow As DataRow In dtKeys.Select("PRIMARY_KEY = False")
                dtKeys.Rows.Remove(oRow)
            Next
            Return dtKeys
        End If
        If sCollection Is Nothing Then Throw New NotSupportedException("This schema needs OLE DB.")
        Dim asRestrictions(aosRestrictions.Length - 1) As String
        For i As Integer = 0 To aosRestrictions.Length - 1
            If aosRestrictions(i) IsNot Nothing Then asRestrictions(i) = CStr(aosRestrictions(i))
        Next
        If sCollection = "Tables" AndAlso asRestrictions(3) = "TABLE" Then asRestrictions(3) = "table"
        If sCollection <> "Columns" Then Return moConnection.GetSchema(sCollection, asRestrictions)

        ' SQLite names a column's declared type (DATA_TYPE "text"); OLE DB gives the type's number, as Jet reports it.
        Dim dtColumns As DataTable = moConnection.GetSchema(sCollection, asRestrictions)
        Dim dtJet As DataTable = dtColumns.Clone()
        dtJet.Columns("DATA_TYPE").DataType = GetType(Integer)
        For Each oRow As DataRow In dtColumns.Rows
            Dim aoValues() As Object = oRow.ItemArray
            aoValues(dtColumns.Columns.IndexOf("DATA_TYPE")) = CInt(JetColumnType(CStr(oRow("DATA_TYPE"))))
            ' The empty value stubs/dao gives a required column left out stands for Jet's own, no declared default.
            If oRow("COLUMN_DEFAULT").ToString() = "0" OrElse oRow("COLUMN_DEFAULT").ToString() = "''" Then aoValues(dtColumns.Columns.IndexOf("COLUMN_HASDEFAULT")) = False
            ' Jet gives a MEMO column (stubs/dao's LONGTEXT) no maximum length: 0.
            If System.Text.RegularExpressions.Regex.IsMatch(CStr(oRow("DATA_TYPE")), "^(MEMO|LONGTEXT|LONGCHAR|NOTE|NTEXT)$", System.Text.RegularExpressions.RegexOptions.IgnoreCase) Then aoValues(dtColumns.Columns.IndexOf("CHARACTER_MAXIMUM_LENGTH")) = 0
            dtJet.Rows.Add(aoValues)
        Next
        Return dtJet
    End Function

    Private Shared Function JetColumnType(ByVal sDeclared As String) As OleDb.OleDbType
        Select Case System.Text.RegularExpressions.Regex.Replace(sDeclared.ToUpperInvariant(), "\(.*$", "").Trim()
            Case "BIT", "YESNO", "LOGICAL", "BOOLEAN", "BOOL" : Return OleDb.OleDbType.Boolean
            Case "BYTE", "TINYINT" : Return OleDb.OleDbType.UnsignedTinyInt
            Case "SHORT", "SMALLINT" : Return OleDb.OleDbType.SmallInt
            Case "LONG", "INT", "INTEGER", "COUNTER", "AUTOINCREMENT", "IDENTITY" : Return OleDb.OleDbType.Integer
            Case "CURRENCY", "MONEY" : Return OleDb.OleDbType.Currency
            Case "SINGLE", "REAL", "FLOAT4" : Return OleDb.OleDbType.Single
            Case "DOUBLE", "FLOAT", "NUMBER" : Return OleDb.OleDbType.Double
            Case "NUMERIC", "DECIMAL" : Return OleDb.OleDbType.Numeric
            Case "DATETIME", "DATE", "TIME", "TIMESTAMP" : Return OleDb.OleDbType.Date
            Case "BINARY", "VARBINARY", "LONGBINARY", "IMAGE", "OLEOBJECT", "GENERAL", "BLOB" : Return OleDb.OleDbType.Binary
            Case "GUID", "UNIQUEIDENTIFIER" : Return OleDb.OleDbType.Guid
            Case Else : Return OleDb.OleDbType.WChar
        End Select
    End Function

    Private Shared Function HidePassword(ByVal sConnectionString As String) As String
        If String.IsNullOrEmpty(sConnectionString) Then Return sConnectionString
        Try
            Dim oBuilder As New Common.DbConnectionStringBuilder()
            oBuilder.ConnectionString = sConnectionString
            oBuilder.Remove("Password")
            oBuilder.Remove("Jet OLEDB:Database Password")
            Return oBuilder.ConnectionString
        Catch oEx As ArgumentException
            Return String.Empty
        End Try
    End Function

#End Region


#Region "CADOConnection - Public Members"

    ''' <summary>
    ''' Disposes only a connection this object created, then drops the reference, so later members
    ''' meet a Nothing connection. An external connection is neither disposed nor released.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        'Destroy our object on the way out
        Dim hr As VbErrors
        Dim sErrStack As String = String.Empty

        Try
            If Not mbExternalConnection Then
                If Not (moConnection Is Nothing) Then
                    moConnection.Dispose()
                    moConnection = Nothing
                End If
            End If

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErrStack)
            hr = Err.Number
            LogError(ex, hr, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrStack)
        End Try
        'Always trap errors
    End Sub


#Region "Database Updates"

    ''' <summary>
    ''' Builds CREATE TABLE from an upgrade line with this layout: 0 operation, 1 table, 2
    ''' constraint flag, 3 column count, then four slots per column starting at index 4 (name, type,
    ''' length, modifier). With a "P" flag and columns a and b the result is "CREATE TABLE T ( colA,
    ''' colB, PRIMARY KEY([a],[b] ))". The "( " opened on the column list is closed by the " ))" at
    ''' the end of the constraint, and the comma after the last column comes right before PRIMARY
    ''' KEY. Always returns True.
    ''' </summary>
    Private Function BuildCreateTableStatement(ByVal asValues() As String, ByVal bSQLDB As Boolean, ByRef sSQL As String) As Boolean
        Dim sConstraint As String = ""
        Dim l As Integer
        Dim lStartField As Integer
        Dim sTable As String
        Dim sColumn As String = ""

        Dim sColumnList As String = ""

        sTable = asValues(1).Trim
        If asValues(2).Length > 0 Then
            Select Case asValues(2).Trim.ToUpper.Substring(0, 1)
                'Constraints:
                Case "P" : sConstraint = "PRIMARY KEY("
                Case Else : sConstraint = ""
            End Select
        End If

        ' An empty count slot skips the column list, leaving only the table name and the
        ' constraint text.
        If asValues(3).Length > 0 Then
            For l = 0 To CInt(asValues(3).Trim.ToString) - 1
                ' Column l starts at l*4+4. With three columns the names sit at indexes 4, 8 and
                ' 12, so the line needs at least 16 fields.
                lStartField = l * 4 + 4

                If bSQLDB Then
                    BuildSQLServerTableColumn(asValues, lStartField, sColumn)
                Else
                    ' Create-table lines always carry a length slot; for non-text types the
                    ' modifier is moved next to the type, where the Jet builder reads it.
                    Dim asColumn() As String = CType(asValues.Clone(), String())
                    Dim sType As String = asColumn(lStartField + 1).Trim.ToUpper
                    If Not (sType.StartsWith("S") OrElse sType.StartsWith("T")) Then
                        asColumn(lStartField + 2) = If(asColumn.Length > lStartField + 3, asColumn(lStartField + 3), "")
                    End If
                    BuildJETColumnStmt(asColumn, lStartField, sColumn, Nothing)
                End If

                sColumnList &= (" " & sColumn & ",")
                ' Every column is added to the key list, so with a "P" flag the key spans all
                ' columns of the new table.
                If sConstraint.Length > 0 Then
                    sConstraint = sConstraint & "[" & asValues(lStartField).Trim() & "]" & ","
                End If
            Next

            sColumnList = "( " & sColumnList
            ' Drops the comma after the last key column and closes both the key list and the
            ' column list opened just above.
            ' Without a key, the column list's trailing comma is dropped and the list is closed.
            If sConstraint.Length > 0 Then
                sConstraint = sConstraint.Substring(0, sConstraint.Length - 1) & " ))"
            Else
                sColumnList = sColumnList.Substring(0, sColumnList.Length - 1) & " )"
            End If
        End If

        sSQL = "CREATE TABLE " & sTable & " " & sColumnList & " " & sConstraint
        Return True
    End Function


    Private Function BuildDropColumnStatement(ByVal asValues() As String, ByRef sSQL As String) As Boolean
        sSQL = "ALTER TABLE " & asValues(1).Trim() & " DROP " & asValues(2).Trim()

        'Return a reference to our newly created SQL statement that builds a column.
        Return True
    End Function


    ''' <summary>
    ''' Appends a type-based DEFAULT clause to sDefault, which in the caller is the column statement
    ''' itself. It keys on the first letter of the type, like BuildJETColumnStmt, and an unknown
    ''' letter throws ApplicationException.
    ''' </summary>
    Private Function BuildJETDefaultValue(ByVal sColumnType As String, ByRef sDefault As String) As Boolean
        Dim sColumnTypeShort As String = sColumnType.Trim.ToUpper.Substring(0, 1)

        Select Case sColumnTypeShort
            Case "B" : sDefault &= " DEFAULT 0 "
            ' The date is written as a Jet date literal in month/day/year form.
            Case "D" : sDefault &= " DEFAULT #1/2/1900# "
            Case "F" : sDefault &= " DEFAULT 0 "
            Case "M" : sDefault &= " DEFAULT NULL "
            Case "S", "T" : sDefault &= " DEFAULT NULL "
            Case "I" : sDefault &= " DEFAULT 0 "
            Case "L" : sDefault &= " DEFAULT 0 "
            Case "N" : sDefault &= " DEFAULT 0 "
            Case Else
                Throw New System.ApplicationException(TL("Invalid field type specified %1:", sColumnType.Substring(0, 1)))
        End Select

        Return True
    End Function


    ''' <summary>
    ''' Reads a Jet column from nColPos in this order: name, type letter, a length slot only for S
    ''' or T, the modifier, then a default value only after a "D" modifier. For a non-text type the
    ''' modifier is therefore the slot right after the type. Example: {"Notes","T","50","D","none"}
    ''' gives "[Notes] Text(50)  DEFAULT 'none'" and sets sDefaultValue to 'none'. Returns True only
    ''' when a "D" modifier supplied a default.
    ''' </summary>
    Private Function BuildJETColumnStmt(ByVal asValues() As String, _
                                        ByVal nColPos As Integer, _
                                        ByRef sColumnStmt As String, _
                                        ByRef sDefaultValue As String) As Boolean
        Dim bHasDefault As Boolean = False
        Dim sColumnType As String
        Dim sColumnModifier As String
        Dim sColumnConstraints As String = ""
        Dim sColumn As String
        Dim cConstantQuote As Char
        Dim bQuotedContants As Boolean
        Dim bUseModifier As Boolean = True


        'Get the 3 basic fields that comprise a column definition.
        sColumn = asValues(nColPos).Trim

        nColPos += 1

        ' Only the first letter of the type slot counts, and case is ignored, so "Text" and "T"
        ' both give Text. An empty type slot throws from Substring.
        Select Case asValues(nColPos).Trim.ToUpper.Substring(0, 1)
            Case "B" : sColumnType = "Bit"
            ' Date defaults are quoted with # but kept out of the column text (bUseModifier is
            ' False). The caller still gets the value through sDefaultValue and writes it with an
            ' UPDATE.
            Case "D" : sColumnType = "Date" : cConstantQuote = "#"c : bQuotedContants = True : bUseModifier = False
            Case "F" : sColumnType = "Single"
            Case "M" : sColumnType = "Memo" : cConstantQuote = "'"c : bQuotedContants = True
            Case "S", "T" : nColPos += 1 : sColumnType = "Text(" & asValues(nColPos) & ")" : cConstantQuote = "'"c : bQuotedContants = True
            Case "I" : sColumnType = "Integer"
            Case "L" : sColumnType = "Long"
            Case "N" : sColumnType = "Double"
            Case Else
                Throw New System.ApplicationException(TL("Invalid field type specified %1:", asValues(nColPos).Trim.ToUpper.Substring(0, 1)))
        End Select

        nColPos += 1

        ' An empty modifier slot gives a plain column with no constraint and no default.
        If asValues(nColPos).Length > 0 Then
            sColumnModifier = asValues(nColPos).Substring(0, 1).ToUpper
            Select Case sColumnModifier
                'Column Modifiers:
                Case "A" : sColumnConstraints = "AUTOINCREMENT"
                Case "F" : sColumnConstraints = "FOREIGN KEY"
                Case "U" : sColumnConstraints = "UNIQUE"
                Case "N" : sColumnConstraints = "NOT NULL"
                Case "D" : nColPos += 1
                    If bQuotedContants Then
                        ' The value is placed between the type's quote characters exactly as given
                        ' in the script.
                        sDefaultValue = cConstantQuote & asValues(nColPos) & cConstantQuote
                    Else
                        sDefaultValue = asValues(nColPos)
                    End If
                    If bUseModifier Then sColumnConstraints = "DEFAULT " & sDefaultValue
                    bHasDefault = True
                Case Else
                    Throw New System.ApplicationException(TL("Invalid Column modifier specified: %1", sColumnModifier))
            End Select
        End If

        'Build our column statement.
        sColumnStmt = "[" & SQLFixup(sColumn) & "] " & sColumnType & "  " & sColumnConstraints

        'Return a reference to our newly created SQL statement that builds a column.
        Return bHasDefault
    End Function

    ''' <summary>
    ''' Reads SQL Server columns as a fixed four-slot block from nPos: name, type letter, length,
    ''' modifier. Unlike the Jet builder, the length slot is always present, the name is not
    ''' bracketed and no default can be given. "M" has no mapping here and throws.
    ''' </summary>
    Private Function BuildSQLServerTableColumn(ByVal asValues() As String, ByVal nPos As Integer, ByRef sColumnStmt As String) As Boolean
        Dim sConstraints As String = ""
        Dim sColumnModifier As String
        Dim sColumnType As String
        Dim sColumn As String
        Dim sFieldType As String

        'Get the 3 basic fields that comprise a column definition.
        sColumn = asValues(nPos).Trim
        sFieldType = asValues(nPos + 1).Trim.ToUpper

        Select Case sFieldType.Substring(0, 1)
            Case "B" : sColumnType = "Bit"
            Case "D" : sColumnType = "datetime"
            Case "F" : sColumnType = "Real"
            ' Text types map to fixed-length nchar of the given length, so stored values are
            ' padded with spaces to that length.
            Case "S", "T" : sColumnType = "nchar(" & asValues(nPos + 2) & ")"
            Case "I" : sColumnType = "Int"
            Case "L" : sColumnType = "Bigint"
            Case "N" : sColumnType = "Numeric"
            Case Else
                Throw New System.ApplicationException(TL("Invalid field type specified %1:", sFieldType.Substring(0, 1)))
        End Select

        If asValues(nPos + 3).Length > 0 Then
            sColumnModifier = asValues(nPos + 3).Substring(0, 1).ToUpper
            Select Case sColumnModifier
                'Column Modifiers:
                Case "A" : sConstraints = "IDENTITY"
                Case "F" : sConstraints = "FOREIGN KEY"
                Case "U" : sConstraints = "UNIQUE"
                Case "N" : sConstraints = "NOT NULL"
                Case Else
                    Throw New System.ApplicationException(TL("Invalid Column modifier specified: %1 ", sColumnModifier))
            End Select
        End If


        'Build our column statement.
        sColumnStmt = sColumn & "  " & sColumnType & "  " & sConstraints

        'Return a reference to our newly created SQL statement that builds a column.
        Return True
    End Function


    ''' <summary>
    ''' Applies or checks a schema upgrade script. The first line is a header and is skipped. Each
    ''' later line is split on macLineSeps into operation, table, column and the column fields. With
    ''' bCheckOnly True nothing is executed, and the result only says whether any line would change
    ''' the schema. Returns False when every line is already applied, or when the filter below
    ''' swallows an error.
    ''' </summary>
    Public Function UpdateDatabaseDef(ByVal oReader As System.IO.StringReader, ByVal macLineSeps As Char, ByVal bCheckOnly As Boolean) As Boolean
        Dim hr As VbErrors
        Dim sErrStack As String = String.Empty

        Try
            Dim sSQL As String = Nothing
            Dim bSQLDB As Boolean = False
            Dim sReturn As String
            Dim asValues As String()
            Dim sOperation, sColumn, sTable, sColumnStmt As String
            Dim sDefaultValue As String = Nothing
            Dim bDatabaseUpdated As Boolean = False

            'Add complex stored processes, DLL updates and other things that cant use SQL past here.

            Try
                'Check which type of database we text against.
                If TypeOf moConnection Is OleDb.OleDbConnection AndAlso CType(moConnection, OleDb.OleDbConnection).Provider.CompareTo("SQLOLEDB") = 0 Then
                    ' Only the exact, case-sensitive provider name SQLOLEDB selects the SQL Server
                    ' builders; every other provider gets Jet syntax.
                    bSQLDB = True
                End If

                sReturn = oReader.ReadLine()

                ' An empty script is rejected. A script with only the header runs nothing and
                ' returns False.
                If sReturn Is Nothing Then Throw New System.ApplicationException(TL("Header missing. Possible corrupted Database Upgrade file."))

                Do
                    sReturn = oReader.ReadLine()

                    If sReturn Is Nothing Then Exit Do

                    ' Every line needs at least three fields, because indexes 0 to 2 are read
                    ' before the operation is checked. A blank line splits into one field and
                    ' throws.
                    asValues = sReturn.Split(macLineSeps)

                    sOperation = asValues(0).Trim.ToUpper
                    sTable = asValues(1).Trim
                    sColumn = asValues(2).Trim
                    sColumnStmt = ""

                    Select Case sOperation
                        Case "A"
                            ' In check mode a missing table counts as a pending change rather than
                            ' an error, so the caller can report that an upgrade is needed.
                            If Not TableExists(sTable) Then
                                If bCheckOnly = False Then
                                    Log("{0}: Alter table operation with no table present. operation aborted.", sTable)
                                    Throw New System.ApplicationException(TL("Invalid operation {%1}", sOperation))
                                Else
                                    bDatabaseUpdated = True
                                    'Not much we can do at this point other than report it.
                                    Continue Do
                                End If
                            Else
                                'Add column to our table with the options specified.
                                If FieldExists(sTable, sColumn) Then Continue Do

                                ' This point is reached only when the column is missing, so
                                ' running the same script again adds nothing twice.
                                If bCheckOnly = False Then
                                    If bSQLDB Then
                                        BuildSQLServerTableColumn(asValues, 2, sColumnStmt)

                                        'Build a Alter table statement here.
                                        sSQL = "ALTER TABLE " & sTable & " ADD " & sColumnStmt

                                        'Execute our SQL statement and return the bad boy.
                                        ExecuteNonQuery(sSQL)
                                    Else
                                        Dim bHasDefault As Boolean

                                        ' Column fields start at index 2 here, so the type letter
                                        ' is at index 3, which is what BuildJETDefaultValue reads
                                        ' below.
                                        bHasDefault = BuildJETColumnStmt(asValues, 2, sColumnStmt, sDefaultValue)

                                        'coming in from an ALTER TABLE statement which means that
                                        If Not bHasDefault Then

                                            ' Without an explicit default, a type-based DEFAULT is
                                            ' appended so the new column gets a value on tables
                                            ' that already hold rows.
                                            BuildJETDefaultValue(asValues(3), sColumnStmt)
                                        End If

                                        'Build a Alter table statement here.
                                        sSQL = "ALTER TABLE " & sTable & " ADD " & sColumnStmt

                                        'Execute our SQL statement and return the bad boy.
                                        ExecuteNonQuery(sSQL)

                                        'Access chokes when trying to add a not null field to a table that contains records since there are
                                        'no default values specified.  To compensate for this issue, I check if at least one record has been
                                        'added to the table.  If so, I then update the value of the newly added column to the default value 
                                        'specified after the column constraints have been created.
                                        If bHasDefault Then
                                            'Make sure that we have a record to insert.
                                            sSQL = String.Format("SELECT COUNT(*) FROM {0}", sTable)
                                            ' Existing rows are filled only when the table has any
                                            ' rows, and only for an explicit "D" default. For date
                                            ' columns this is the only place the default gets
                                            ' written, since it is kept out of the DDL.
                                            If CInt(ExecuteScalar(sSQL)) > 0 Then
                                                sSQL = "UPDATE " & sTable & " SET " & sColumn & " = " & sDefaultValue
                                                ExecuteNonQuery(sSQL)
                                            End If
                                        End If
                                    End If
                                End If
                                bDatabaseUpdated = True
                            End If

                        Case "C"
                            ' "C" on an existing table is logged and skipped and does not count as
                            ' a change, unlike "A" on a missing table.
                            If TableExists(sTable) Then
                                Log("{0}: Create table operation with a table that already exists. column not inserted.", sTable)
                                Continue Do
                            End If
                            If bCheckOnly = False Then
                                If BuildCreateTableStatement(asValues, bSQLDB, sSQL) Then
                                    ExecuteNonQuery(sSQL)
                                Else
                                    Log("{0}: Failed to build the create table query.{1}{2}{3}", sTable, vbCrLf, vbTab, sReturn)
                                End If
                            End If

                            bDatabaseUpdated = True


                        Case "M"
                            'Add column to our table with the options specified.
                            If bCheckOnly = False Then
                                ' "M" always counts as a change, even when the column already has
                                ' the given definition, so a script containing an "M" line reports
                                ' an update on every check.
                                If bSQLDB Then
                                    BuildSQLServerTableColumn(asValues, 2, sColumnStmt)
                                Else
                                    BuildJETColumnStmt(asValues, 2, sColumnStmt, Nothing)
                                End If

                                ' Existing columns are redefined with ALTER and missing ones are
                                ' added, so "M" also works for new columns.
                                If FieldExists(sTable, sColumn) Then
                                    sSQL = "ALTER TABLE " & sTable & " ALTER COLUMN " & sColumnStmt
                                Else
                                    sSQL = "ALTER TABLE " & sTable & " ADD " & sColumnStmt
                                End If

                                ExecuteNonQuery(sSQL)
                            End If
                            bDatabaseUpdated = True

                        Case Else
                            Throw New System.ApplicationException(TL("Invalid operation {%1}", sOperation))

                    End Select

                Loop

            Finally
                'We have read all the file.  Close the reader
                oReader.Close()
            End Try

            Return bDatabaseUpdated

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErrStack)
            hr = Err.Number
            LogError(ex, hr, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrStack)
        End Try

    End Function

#End Region


#Region "Network Data Access"


#Region "Group - Data Manipulation"

    ''' <summary>
    ''' Returns a new table with the source's schema and a copy of every row not marked Deleted.
    ''' Reading ItemArray of a deleted row throws, which is why those rows are skipped. The copies
    ''' are added with Rows.Add, so each one is in the Added state whatever its state in the source,
    ''' and a later Update inserts all of them.
    ''' </summary>
    Public Shared Function CopyAdd(ByVal dtSource As DataTable) As DataTable
        Dim hr As VbErrors
        Dim sErrStack As String = String.Empty

        Try
            Dim dtDerived As DataTable

            Try
                dtDerived = dtSource.Clone

                For i As Integer = 0 To dtSource.Rows.Count - 1
                    If dtSource.Rows(i).RowState <> DataRowState.Deleted Then
                        dtDerived.Rows.Add(dtSource.Rows(i).ItemArray)
                    End If
                Next

                Return dtDerived
            Catch oEx As OleDb.OleDbException
                DumpException(oEx)

                Throw oEx
            End Try

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErrStack)
            hr = Err.Number
            LogError(ex, hr, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrStack)
        End Try
    End Function


    ''' <summary>
    ''' Puts both tables in a new DataSet and relates parent to child. A DataTable can belong to
    ''' only one DataSet, so a table already in another set makes Add throw.
    ''' </summary>
    Public Shared Function ConnectTables(ByVal sRelationName As String, _
                                         ByVal dtParent As DataTable, _
                                         ByVal sParentColumn As String, _
                                         ByVal dtChild As DataTable, _
                                         ByVal sChildColumn As String) As DataSet
        Dim hr As VbErrors
        Dim sErrStack As String = String.Empty

        Try
            Try
                'Create a new dataset and add the tables to the collection so we can do some relating
                Dim dsData As New DataSet
                dsData.Tables.Add(dtParent)

                ConnectTables(dsData, sRelationName, dtParent, sParentColumn, dtChild, sChildColumn)

                Return dsData

            Catch oEx As OleDb.OleDbException
                DumpException(oEx)

                Throw oEx
            End Try

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErrStack)
            hr = Err.Number
            LogError(ex, hr, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrStack)
        End Try
    End Function


    ''' <summary>
    ''' The parent must already be in dsData; only the child is added here. Adding the relation also
    ''' creates a unique constraint on the parent column and a foreign key on the child column.
    ''' Duplicate parent values, or child rows without a parent, make Add fail.
    ''' </summary>
    Public Shared Sub ConnectTables(ByVal dsData As DataSet, _
                                    ByVal sRelationName As String, _
                                    ByVal dtParent As DataTable, _
                                    ByVal sParentColumn As String, _
                                    ByVal dtChild As DataTable, _
                                    ByVal sChildColumn As String)
        Dim hr As VbErrors
        Dim sErrStack As String = String.Empty

        Try
            Dim dlDataTableRelate As DataRelation

            Try
                dsData.Tables.Add(dtChild)

                'Specifies the relationship between the two tables by using the respective columns in each dataset.
                dlDataTableRelate = New DataRelation(sRelationName, dtParent.Columns.Item(sParentColumn), dtChild.Columns.Item(sChildColumn))

                dsData.Relations.Add(dlDataTableRelate)
            Catch oEx As OleDb.OleDbException
                DumpException(oEx)

                Throw oEx
            End Try

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErrStack)
            hr = Err.Number
            LogError(ex, hr, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrStack)
        End Try
    End Sub


    ''' <summary>
    ''' Logs each provider error with its message, source, native code and SQLSTATE on separate
    ''' lines.
    ''' </summary>
    Public Shared Sub DumpException(ByVal e As OleDb.OleDbException)
        Dim hr As VbErrors
        Dim sErrStack As String = String.Empty

        Try
            For i As Integer = 0 To e.Errors.Count - 1
                Log(e.Errors(i).Message & vbCrLf & e.Errors(i).Source & vbCrLf & e.Errors(i).NativeError & vbCrLf & e.Errors(i).SQLState)
            Next

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErrStack)
            hr = Err.Number
            LogError(ex, hr, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrStack)
        End Try
    End Sub


    ''' <summary>
    ''' The context text is logged again before each provider error, so an exception with three
    ''' errors logs it three times.
    ''' </summary>
    Public Shared Sub DumpException(ByVal e As OleDb.OleDbException, ByVal sSQL As String)
        Dim hr As VbErrors
        Dim sErrStack As String = String.Empty

        Try
            For i As Integer = 0 To e.Errors.Count - 1
                Log("Other info during exception: " & sSQL)
                Log(e.Errors(i).Message & vbCrLf & e.Errors(i).Source & vbCrLf & e.Errors(i).NativeError & vbCrLf & e.Errors(i).SQLState)
            Next

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErrStack)
            hr = Err.Number
            LogError(ex, hr, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrStack)
        End Try
    End Sub


    Private Shared Sub Log(ByVal sFormat As String, ByVal ParamArray aoArg() As Object)
        modOTError.Log(sFormat, aoArg)
    End Sub

#End Region

    Public Function Execute(ByVal sSQL As String) As Integer
        'Actually, lets change this behavior slightly
        Dim hr As VbErrors
        Dim sErrStack As String = String.Empty

        Try
            Return ExecuteNonQuery(sSQL)

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErrStack)
            hr = Err.Number
            LogError(ex, hr, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrStack)
        End Try
    End Function


    ''' <summary>
    ''' Same as the one-argument Execute; the DAO option is ignored.
    ''' </summary>
    <Obsolete("Remove this function after DAO is not used anymore.")> _
    Public Function Execute(ByVal sSQL As String, ByVal obsolete As dao.RecordsetOptionEnum) As Integer
        'Actually, lets change this behavior slightly
        Dim hr As VbErrors
        Dim sErrStack As String = String.Empty

        Try
            Return ExecuteNonQuery(sSQL)

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErrStack)
            hr = Err.Number
            LogError(ex, hr, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrStack)
        End Try
    End Function


    ''' <summary>
    ''' Runs sSQL on moConnection, which must already be open, and returns the number of rows
    ''' affected. The SQL is rewritten by ConvertSQLToANSI92 first, so DumpException logs the
    ''' rewritten text. While a transaction is pending on the connection, the overload that takes it
    ''' must be used, because ADO.NET rejects a command that lacks the connection's transaction.
    ''' </summary>
    Public Function ExecuteNonQuery(ByVal sSQL As String) As Integer
        'Given a SQL update query, this function executes the query against the 
        'currently open var. of this class and returns the number of rows affected.
        Dim hr As VbErrors
        Dim sErrStack As String = String.Empty

        Try
            Dim nRows As Integer
            Dim oCmd As Common.DbCommand

            Try
                ConvertSQLToANSI92(sSQL)

                'Create a new ADO Command object
                oCmd = NewCommand(sSQL, moConnection, Nothing)

                'Run execute method, returns total number of records affected by the Command statement
                nRows = oCmd.ExecuteNonQuery()

                'Reset our services losing references.
                oCmd.Dispose()

                Return nRows
            Catch oEx As OleDb.OleDbException
                DumpException(oEx, sSQL)

                Throw oEx
            End Try

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErrStack)
            hr = Err.Number
            LogError(ex, hr, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrStack)
        End Try
    End Function


    ''' <summary>
    ''' oTransaction must belong to moConnection.
    ''' </summary>
    Public Function ExecuteNonQuery(ByVal sSQL As String, ByVal oTransaction As Common.DbTransaction) As Integer
        'Given a SQL update query, this function executes the query against the 
        'currently open var. of this class and returns the number of rows affected.
        Dim hr As VbErrors
        Dim sErrStack As String = String.Empty

        Try
            Dim nRows As Integer
            Dim oCmd As Common.DbCommand

            Try
                ConvertSQLToANSI92(sSQL)

                'Create a new ADO Command object
                oCmd = NewCommand(sSQL, moConnection, oTransaction)

                'Run execute method, returns total number of records affected by the Command statement
                nRows = oCmd.ExecuteNonQuery()

                'Reset our services losing references.
                oCmd.Dispose()

                Return nRows
            Catch oEx As OleDb.OleDbException
                DumpException(oEx, sSQL)

                Throw oEx
            End Try

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErrStack)
            hr = Err.Number
            LogError(ex, hr, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrStack)
        End Try
    End Function


    ''' <summary>
    ''' Returns the first column of the first row: Nothing when there are no rows, DBNull.Value when
    ''' that value is NULL. CInt on the result, as UpdateDatabaseDef does, needs a query that always
    ''' yields a value, such as COUNT(*).
    ''' </summary>
    Public Function ExecuteScalar(ByVal sSQL As String) As Object
        'Given a SQL query, this function executes the query against the 
        'passed in connection object returning a data set of the query
        Dim hr As VbErrors
        Dim sErrStack As String = String.Empty

        Try
            Dim oResult As Object
            Dim oCmd As Common.DbCommand

            Try
                ConvertSQLToANSI92(sSQL)

                'Create a new ADO Command object
                oCmd = NewCommand(sSQL, moConnection, Nothing)

                'Get the result of our query which can only be a singular type.
                oResult = oCmd.ExecuteScalar

                'Reset our services losing references.
                oCmd.Dispose()

                Return oResult
            Catch oEx As OleDb.OleDbException
                DumpException(oEx, sSQL)

                Throw oEx
            End Try

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErrStack)
            hr = Err.Number
            LogError(ex, hr, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrStack)
        End Try
    End Function


    Public Function ExecuteScalar(ByVal sSQL As String, ByVal oTransaction As Common.DbTransaction) As Object
        'Given a SQL query, this function executes the query against the 
        'passed in connection object returning a data set of the query
        Dim hr As VbErrors
        Dim sErrStack As String = String.Empty

        Try
            Dim oResult As Object
            Dim oCmd As Common.DbCommand

            Try
                ConvertSQLToANSI92(sSQL)

                'Create a new ADO Command object
                oCmd = NewCommand(sSQL, moConnection, oTransaction)

                'Get the result of our query which can only be a singular type.
                oResult = oCmd.ExecuteScalar

                'Reset our services losing references.
                oCmd.Dispose()

                Return oResult
            Catch oEx As OleDb.OleDbException
                DumpException(oEx, sSQL)

                Throw oEx
            End Try

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErrStack)
            hr = Err.Number
            LogError(ex, hr, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrStack)
        End Try
    End Function


    ''' <summary>
    ''' Runs the query on a new connection built from moConnection's connection string, so the
    ''' reader does not block other commands on moConnection. CloseConnection ties that connection's
    ''' life to the reader: the caller must close the reader, or the connection stays open.
    ''' </summary>
    Public Function GetDataReader(ByVal sSQL As String) As Common.DbDataReader
        'Given a SQL query, this function executes the query against the 
        'passed in connection object returning a data set of the query
        Dim hr As VbErrors
        Dim sErrStack As String = String.Empty

        Try
            Dim oConn As Common.DbConnection
            Dim oCmd As Common.DbCommand

            Try

                oConn = moFactory.CreateConnection()
                oConn.ConnectionString = moConnection.ConnectionString

                ConvertSQLToANSI92(sSQL)

                'Create a new ADO Command object
                oCmd = NewCommand(sSQL, oConn, Nothing)

                TraceInfo("CADOConnection.GetDataReader(). ConnectionString=" & HidePassword(moConnection.ConnectionString))

                'Open the connection.
                oConn.Open()

                Try
                    Return oCmd.ExecuteReader(CommandBehavior.CloseConnection)
                Catch
                    oConn.Dispose()
                    Throw
                End Try

            Catch oEx As OleDb.OleDbException
                DumpException(oEx, sSQL)

                Throw oEx
            End Try

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErrStack)
            hr = Err.Number
            LogError(ex, hr, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrStack)
        End Try
    End Function


    ''' <summary>
    ''' Runs on moConnection itself. While this reader is open no other command can run on that
    ''' connection, and closing the reader leaves the connection open.
    ''' </summary>
    Public Function GetDataReaderEx(ByVal sSQL As String) As Common.DbDataReader
        'Given a SQL query, this function executes the query against the 
        'passed in connection object returning a data set of the query
        Dim hr As VbErrors
        Dim sErrStack As String = String.Empty

        Try
            Dim oCmd As Common.DbCommand

            Try

                ConvertSQLToANSI92(sSQL)

                'Create a new ADO Command object
                oCmd = NewCommand(sSQL, moConnection, Nothing)

                'Caution: If you attempt to update the database while using the DataReader Object, 
                'then an OleDb Exception with a Message similar to Cannot update due to pending 
                'results being returned will be thrown, therefore reconstruct a new connection 
                'object and open it for the reader.
                Return oCmd.ExecuteReader(CommandBehavior.Default)

            Catch oEx As OleDb.OleDbException
                DumpException(oEx, sSQL)

                Throw oEx
            End Try

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErrStack)
            hr = Err.Number
            LogError(ex, hr, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrStack)
        End Try
    End Function


    ''' <summary>
    ''' Fills a DataSet named sTable; the table inside takes the adapter's default name "Table", not
    ''' sTable. AddWithKey plus FillSchema copy primary keys and unique constraints, so rows can be
    ''' found by key. If moConnection is closed, Fill opens it and closes it again afterwards.
    ''' </summary>
    Public Function GetDataSet(ByVal sSQL As String, ByVal sTable As String) As DataSet
        'Given a SQL query, this function executes the query against the 
        'passed in connection object returning a data set of the query
        Dim hr As VbErrors
        Dim sErrStack As String = String.Empty

        Try
            Dim sErr As String
            Dim oData As DataSet
            Dim oCmd As Common.DbDataAdapter

            Try
                'This return value could be either a recordset or a dataset depending on which
                'version of the object you want to use. We recomend ALWAYS using the live
                'datasets instead of recordsets

                'Error check the referenced parameter(s)
                sErr = VerifyNonNullReference("sSQL", CStr(sSQL))
                ' VerifyNonNullReference returns a message only when the check fails; Nothing
                ' means the argument passed.
                If Not sErr Is Nothing Then Throw New System.ApplicationException(sErr)
                sErr = VerifyNonNullReference("moConnection", moConnection)
                If Not sErr Is Nothing Then Throw New System.ApplicationException(sErr)

                'Initialize our data set.
                oData = New DataSet(sTable)

                ConvertSQLToANSI92(sSQL)

                'Extract the data from the data base
                oCmd = moFactory.CreateDataAdapter()
                oCmd.SelectCommand = NewCommand(sSQL, moConnection, Nothing)

                'Add the schema info to the data set so we automatically have primary key and unique constraints.
                oCmd.MissingSchemaAction = MissingSchemaAction.AddWithKey

                oCmd.FillSchema(oData, SchemaType.Source)

                TraceInfo("CADOConnection.GetDataSet(). ConnectionString=" & HidePassword(moConnection.ConnectionString))

                'Fill it with the data set values from the server
                oCmd.Fill(oData)

                'Reset the data adapter object.
                oCmd.Dispose()

                Return oData

            Catch oEx As OleDb.OleDbException
                DumpException(oEx, sSQL)

                Throw oEx
            End Try

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErrStack)
            hr = Err.Number
            LogError(ex, hr, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrStack)
        End Try
    End Function


    ''' <summary>
    ''' Same as GetDataSet, but fills a single DataTable named sTable.
    ''' </summary>
    Public Function GetDataTable(ByVal sSQL As String, ByVal sTable As String) As DataTable
        'Given a SQL query, this function executes the query against the 
        'passed in connection object returning a data set of the query
        Dim hr As VbErrors
        Dim sErrStack As String = String.Empty

        Try
            Dim oTable As DataTable
            Dim oCmd As Common.DbDataAdapter

            Try
                'Initialize our output table
                oTable = New DataTable(sTable)

                ConvertSQLToANSI92(sSQL)

                'Extract the data from the data base
                oCmd = moFactory.CreateDataAdapter()
                oCmd.SelectCommand = NewCommand(sSQL, moConnection, Nothing)

                'Add the schema info to the data table so we automatically have primary key and unique constraints.
                oCmd.MissingSchemaAction = MissingSchemaAction.AddWithKey

                'Extract the data from the data base
                oCmd.FillSchema(oTable, SchemaType.Source)

                'Now fill our new table with data from the server.
                oCmd.Fill(oTable)

                'Reset the data adapter object.
                oCmd.Dispose()

                Return oTable
            Catch oEx As OleDb.OleDbException
                DumpException(oEx, sSQL)

                Throw oEx
            End Try

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErrStack)
            hr = Err.Number
            LogError(ex, hr, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrStack)
        End Try
    End Function


    Public Function GetDataView(ByVal sSQL As String, ByVal sTable As String) As DataView
        'Given a SQL query, this function executes the query against the 
        'passed in connection object returning a data set of the query
        Dim hr As VbErrors
        Dim sErrStack As String = String.Empty

        Try
            Dim oDT As DataTable

            Try
                ' The SQL goes through the conversion twice, here and again inside GetDataTable.
                ConvertSQLToANSI92(sSQL)

                oDT = GetDataTable(sSQL, sTable)

                'Now set our output table
                Return New DataView(oDT)
            Catch oEx As OleDb.OleDbException
                DumpException(oEx, sSQL)

                Throw oEx
            End Try

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErrStack)
            hr = Err.Number
            LogError(ex, hr, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrStack)
        End Try
    End Function


    ''' <summary>
    ''' Runs the update outside any transaction.
    ''' </summary>
    Public Sub Update(ByVal dtData As DataTable, _
                      ByVal sSQL As String)
        'Save the linked tables using the InsertSQL, deleteSQL and updateSQL strings
        Dim hr As VbErrors
        Dim sErrStack As String = String.Empty

        Try
            Update(dtData, sSQL, Nothing)

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErrStack)
            hr = Err.Number
            LogError(ex, hr, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrStack)
        End Try
    End Sub


    ''' <summary>
    ''' Writes the pending changes in dtData back, using commands the CommandBuilder derives from
    ''' sSQL. The SELECT must read a single table and return a primary key or unique column, or the
    ''' builder cannot produce update and delete commands. Rows are sent one by one according to
    ''' RowState and accepted after each success. The bracket quotes let names with spaces or
    ''' reserved words through.
    ''' </summary>
    Public Sub Update(ByVal dtData As DataTable, _
                      ByVal sSQL As String, _
                      ByVal oTransaction As Common.DbTransaction)
        'Save the linked tables using the InsertSQL, deleteSQL and updateSQL strings
        Dim hr As VbErrors
        Dim sErrStack As String = String.Empty

        Try
            Try
                Dim oCmd As Common.DbDataAdapter
                Dim oBld As Common.DbCommandBuilder

                ConvertSQLToANSI92(sSQL)

                'Extract the data from the data base
                oCmd = moFactory.CreateDataAdapter()
                oCmd.SelectCommand = NewCommand(sSQL, moConnection, Nothing)
                oBld = moFactory.CreateCommandBuilder()
                oBld.DataAdapter = oCmd
                oBld.QuotePrefix = "["
                oBld.QuoteSuffix = "]"

                If oCmd.SelectCommand IsNot Nothing Then oCmd.SelectCommand.Transaction = oTransaction
                If oCmd.DeleteCommand IsNot Nothing Then oCmd.DeleteCommand.Transaction = oTransaction
                If oCmd.InsertCommand IsNot Nothing Then oCmd.InsertCommand.Transaction = oTransaction
                If oCmd.UpdateCommand IsNot Nothing Then oCmd.UpdateCommand.Transaction = oTransaction
                If mbNoOleDb Then UnknownNamesToParameters(oCmd.SelectCommand, sSQL)

                'Update the base table data
                oCmd.Update(dtData)

                oCmd.Dispose()
                oBld.Dispose()

            Catch oEx As OleDb.OleDbException
                DumpException(oEx, sSQL)

                Throw oEx
            End Try

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErrStack)
            hr = Err.Number
            LogError(ex, hr, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrStack)
        End Try
    End Sub


    ''' <summary>
    ''' Jet takes a name of a query that is no column for a parameter, and the builder only reads the SELECT's
    ''' columns (it never runs it), so a sort on such a name does no harm there. SQLite names the column it does
    ''' not know: each becomes a parameter as in Jet, without a value (Null) as the SELECT is not run.
    ''' </summary>
    Private Shared Sub UnknownNamesToParameters(ByVal oSelect As Common.DbCommand, ByVal sSQL As String)
        Dim asParams As New List(Of String)
        Dim bOpen As Boolean = (oSelect.Connection.State = ConnectionState.Closed)
        If bOpen Then oSelect.Connection.Open()
        Try
            Do
                Try
                    oSelect.ExecuteReader(CommandBehavior.SchemaOnly Or CommandBehavior.KeyInfo).Dispose()
                    Exit Do
                Catch oEx As Common.DbException
                    Dim oName As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(oEx.Message, "no such column: ([\w.]+)")
                    If Not oName.Success OrElse asParams.Contains(oName.Groups(1).Value) Then Throw
                    asParams.Add(oName.Groups(1).Value)
                    oSelect.CommandText = dao.Database.JetToSqlite(sSQL, asParams)
                    Dim oParam As Common.DbParameter = oSelect.CreateParameter()
                    oParam.ParameterName = "@p" & (asParams.Count - 1)
                    oParam.Value = DBNull.Value
                    oSelect.Parameters.Add(oParam)
                End Try
            Loop
        Finally
            If bOpen Then oSelect.Connection.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Matches only objects of type TABLE, so views and system tables are not found. The
    ''' restriction order is catalog, schema, table name, table type.
    ''' </summary>
    Public Function TableExists(ByVal sTable As String) As Boolean
        'Cant access a table directly through a connection object so
        'Query the internal ADO lookup table named tables against our
        'connection object and return true or false if the value is present.
        Dim hr As VbErrors
        Dim sErrStack As String = String.Empty

        Try
            Dim oRst As DataTable

            Try
                'Open our query
                Dim aosRestrictions() As Object = {Nothing, Nothing, sTable, "TABLE"}

                oRst = GetSchemaTable(OleDb.OleDbSchemaGuid.Tables, "Tables", aosRestrictions)

                'Check if one table is returned.
                Return oRst.Rows.Count > 0

            Catch oEx As OleDb.OleDbException
                DumpException(oEx, sTable)

                Throw oEx
            Finally
                ' oRst is still Nothing when the schema call throws.
                If Not oRst Is Nothing Then
                    oRst.Dispose()
                End If
            End Try

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErrStack)
            hr = Err.Number
            LogError(ex, hr, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrStack)
        End Try
    End Function


    ''' <summary>
    ''' The restriction order is catalog, schema, table, column. A missing table gives False as
    ''' well.
    ''' </summary>
    Public Function FieldExists(ByVal sTable As String, _
                                ByVal sField As String) As Boolean
        Dim hr As VbErrors
        Dim sErrStack As String = String.Empty

        Try
            'Cant access a table directly through a connection object so
            'Query the internal ADO lookup table named tables against our
            'connection object and return true or false if the value is present.
            Dim oRst As DataTable

            Try
                'Open our query
                Dim aosRestrictions() As Object = {Nothing, Nothing, sTable, sField}

                oRst = GetSchemaTable(OleDb.OleDbSchemaGuid.Columns, "Columns", aosRestrictions)

                'Check if one table is returned.
                Return oRst.Rows.Count > 0

            Catch oEx As OleDb.OleDbException
                DumpException(oEx, sTable & "." & sField)

                Throw oEx
            Finally
                If Not oRst Is Nothing Then
                    oRst.Dispose()
                End If
            End Try

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErrStack)
            hr = Err.Number
            LogError(ex, hr, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrStack)
        End Try
    End Function


    ''' <summary>
    ''' Counts user tables only (type TABLE); views and system tables are left out.
    ''' </summary>
    Public Function NumTables() As Integer
        Dim hr As VbErrors
        Dim sErrStack As String = String.Empty

        Try
            'Cant access a table directly through a connection object so
            'Query the internal ADO lookup table named tables against our
            'connection object and return true or false if the value is present.
            Dim oRst As DataTable

            Try
                'Open our query
                Dim aosRestrictions() As Object = {Nothing, Nothing, Nothing, "TABLE"}

                oRst = GetSchemaTable(OleDb.OleDbSchemaGuid.Tables, "Tables", aosRestrictions)

                'Check if one table is returned.
                Return oRst.Rows.Count

            Catch oEx As OleDb.OleDbException
                DumpException(oEx)

                Throw oEx
            Finally
                If Not oRst Is Nothing Then
                    oRst.Dispose()
                End If
            End Try

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErrStack)
            hr = Err.Number
            LogError(ex, hr, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrStack)
        End Try
    End Function


    ''' <summary>
    ''' A missing table counts as zero columns. On a mismatch the actual and expected counts are
    ''' logged.
    ''' </summary>
    Public Function NumFieldCheck(ByVal sTable As String, _
                                  ByVal nNumFields As Integer) As Boolean
        Dim hr As VbErrors
        Dim sErrStack As String = String.Empty

        Try
            Dim oRst As DataTable

            Try
                'Open our query
                Dim aosRestrictions() As Object = {Nothing, Nothing, sTable, Nothing}

                oRst = GetSchemaTable(OleDb.OleDbSchemaGuid.Columns, "Columns", aosRestrictions)

                'Check if one table is returned.
                If oRst.Rows.Count <> nNumFields Then
                    Log(TL("Invalid number of columns in table [%1]: %2 should be %3!", sTable, oRst.Rows.Count, nNumFields))
                    Return False
                Else
                    Return True
                End If

            Catch oEx As OleDb.OleDbException
                DumpException(oEx, sTable)

                Throw oEx
            Finally
                If Not oRst Is Nothing Then
                    oRst.Dispose()
                End If
            End Try

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErrStack)
            hr = Err.Number
            LogError(ex, hr, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrStack)
        End Try
    End Function


    Public Function GetFieldCount(ByVal sTable As String) As Integer
        Dim hr As VbErrors
        Dim sErrStack As String = String.Empty

        Try
            Dim oRst As DataTable

            Try
                'Open our query
                Dim aosRestrictions() As Object = {Nothing, Nothing, sTable, Nothing}

                oRst = GetSchemaTable(OleDb.OleDbSchemaGuid.Columns, "Columns", aosRestrictions)

                'Check if one table is returned.
                Return oRst.Rows.Count

            Catch oEx As OleDb.OleDbException
                DumpException(oEx, sTable)

                Throw oEx
            Finally
                If Not oRst Is Nothing Then
                    oRst.Dispose()
                End If
            End Try

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErrStack)
            hr = Err.Number
            LogError(ex, hr, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrStack)
        End Try
    End Function


    ''' <summary>
    ''' Compares one column's schema row with the expected type, nullability, default presence,
    ''' string length and default value. The checks run in that order and stop at the first failure,
    ''' whose message is the only one logged. Returns False for a missing column.
    ''' </summary>
    Public Function FieldTypeCheck(ByVal sTable As String, _
                                   ByVal sColumn As String, _
                                   ByVal nDBType As OleDb.OleDbType, _
                                   ByVal nLength As Integer, _
                                   ByVal bRequired As Boolean, _
                                   ByVal bHasDefaultValue As Boolean, _
                                   ByVal oDefault As Object) As Boolean
        Dim hr As VbErrors
        Dim sErrStack As String = String.Empty

        Try
            Try
                'Open the schema collection.
                Dim aosRestrictions() As Object = {Nothing, Nothing, sTable, sColumn}

                Dim oRst As DataTable
                Dim sErrorDetail As String = ""

                oRst = GetSchemaTable(OleDb.OleDbSchemaGuid.Columns, "Columns", aosRestrictions)
                Dim bResult As Boolean = True

                If bResult And oRst.Rows.Count = 0 Then
                    sErrorDetail = TL("The column [%1] is not found in table [%2]!", sColumn, sTable)
                    bResult = False
                End If

                ' bRequired True means IS_NULLABLE must be False.
                If bResult Then
                    'DATA_TYPE
                    'IS_NULLABLE
                    'COLUMN_HASDEFAULT
                    'CHARACTER_MAXIMUM_LENGTH
                    If Not (CInt(oRst.Rows(0)("DATA_TYPE")) = nDBType _
                            And CBool(oRst.Rows(0)("IS_NULLABLE")) = Not bRequired _
                            And CBool(oRst.Rows(0)("COLUMN_HASDEFAULT")) = bHasDefaultValue) Then
                        sErrorDetail = TL("Wrong properties for column [%1] in table [%2]: %3, %4, %5 should be %6, %7, %8.", _
                                   sColumn, sTable, CType(CInt(oRst.Rows(0)("DATA_TYPE")), OleDb.OleDbType), _
                                   IIf(CBool(oRst.Rows(0)("IS_NULLABLE")), "AllowNull", "Required"), _
                                   IIf(CBool(oRst.Rows(0)("COLUMN_HASDEFAULT")), "HasDefault", "NoDefaultValue"), _
                                   nDBType, _
                                   IIf(Not bRequired, "AllowNull", "Required"), _
                                   IIf(bHasDefaultValue, "HasDefault", "noDefaultValue"))
                        bResult = False
                    End If
                End If


                ' Length is checked only for string types; for other types nLength is ignored.
                If bResult = True AndAlso IsDBStringType(nDBType) AndAlso CInt(oRst.Rows(0)("CHARACTER_MAXIMUM_LENGTH")) <> nLength Then
                    sErrorDetail = TL("Invalid string maximum length for column [%1] in table [%2]. %3 should be %4", sColumn, sTable, CInt(oRst.Rows(0)("CHARACTER_MAXIMUM_LENGTH")), nLength)
                    bResult = False
                End If

                If bResult Then
                    If bHasDefaultValue Then
                        If IsDBStringType(nDBType) Then
                            ' String defaults must match the exact text the provider reports in
                            ' COLUMN_DEFAULT.
                            bResult = CStr(oRst.Rows(0)("COLUMN_DEFAULT")) = CStr(oDefault)
                        ElseIf IsDBNumericType(nDBType) Then
                            ' Numeric defaults are compared as Double, so "0" and 0.0 match. Types
                            ' in neither list, such as dates, bits, Decimal and Currency, pass
                            ' whenever a default is present.
                            bResult = CDbl(oRst.Rows(0)("COLUMN_DEFAULT")) = CDbl(oDefault)
                        Else
                            bResult = True
                        End If
                        If Not bResult Then
                            sErrorDetail = TL("Wrong default value for column [%1] in table [%2]. %3 should be %4.", _
                                   sColumn, sTable, CStr(oRst.Rows(0)("COLUMN_DEFAULT")), oDefault.ToString)
                        End If
                    End If
                End If
                oRst.Clear()
                oRst.Dispose()
                oRst = Nothing

                If bResult = True Then
                    Return True
                Else
                    Log(sErrorDetail)
                    Return False
                End If

            Catch oEx As OleDb.OleDbException
                DumpException(oEx, sTable & "." & sColumn)


                Throw oEx
            End Try

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErrStack)
            hr = Err.Number
            LogError(ex, hr, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrStack)
        End Try
    End Function


    ''' <summary>
    ''' True only when the table's primary key has exactly the given columns, in any order and
    ''' ignoring case. A missing key, a count mismatch or a column not in the key is logged. Exit
    ''' Try then skips Return True, so the function returns False.
    ''' </summary>
    Public Function PrimaryKeyCheck(ByVal sTable As String, ByVal asColumns As String()) As Boolean
        Dim hr As VbErrors
        Dim sErrStack As String = String.Empty

        Try
            Dim oRst As DataTable

            Try
                'Open the schema collection.
                Dim aosRestrictions() As Object = {Nothing, Nothing, sTable}

                aosRestrictions = {Nothing, Nothing, sTable}

                oRst = GetSchemaTable(OleDb.OleDbSchemaGuid.Primary_Keys, Nothing, aosRestrictions)
                If oRst.Rows.Count <> asColumns.Length Then
                    Log(TL("Primary key on table [%1] is missing, or has wrong number of fields (%2 vs %3).", sTable, _
                        oRst.Rows.Count, asColumns.Length))
                    Exit Try
                End If
                Dim bFound As Boolean
                For i As Integer = 0 To asColumns.Length - 1
                    bFound = False
                    For iRow As Integer = 0 To oRst.Rows.Count - 1
                        If StrComp(CStr(oRst.Rows(iRow).Item("Column_Name")), asColumns(i), CompareMethod.Text) = 0 Then
                            bFound = True
                        End If
                    Next
                    If Not bFound Then
                        Log(TL("Primary key does not include specified column '%1'.", asColumns(i)))
                        Exit Try
                    End If
                Next
                Return True

            Catch oEx As OleDb.OleDbException
                DumpException(oEx, sTable)

                Throw oEx
            Finally
                If Not oRst Is Nothing Then
                    oRst.Dispose()
                End If
            End Try

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErrStack)
            hr = Err.Number
            LogError(ex, hr, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrStack)
        End Try
    End Function


    ''' <summary>
    ''' Copies sSourceTable from the Jet file at sDBPathSource into sDestinationTable of this
    ''' connection's database. The statement runs on the source connection; when the files differ,
    ''' Jet's IN clause targets moConnection.DataSource. An existing destination gets the rows
    ''' appended, and SELECT * means the column layouts must line up. A missing destination is
    ''' created by SELECT INTO. A missing source table does nothing and logs nothing.
    ''' </summary>
    Public Sub CopyTable(ByVal sDBPathSource As String, _
                         ByVal sSourceTable As String, _
                         ByVal sDestinationTable As String)
        Dim hr As VbErrors
        Dim sErrStack As String = String.Empty

        Try
            Dim oDBSource As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sDBPathSource)
            ' Paths are compared as text, ignoring case, so two spellings of the same file count
            ' as different databases and take the IN form.
            Dim bSameDB As Boolean = (StrComp(sDBPathSource, moConnection.DataSource, vbTextCompare) = 0)
            Dim sSQL As String

            TraceInfo("CADOConnection.CopyTable(). ConnectionString=" & HidePassword(moConnection.ConnectionString))

            oDBSource.Open()

            If oDBSource.TableExists(sSourceTable) Then
                If TableExists(sDestinationTable) Then
                    'Destination table exists
                    If bSameDB Then
                        sSQL = "INSERT INTO [" & sDestinationTable & "] SELECT * FROM [" & sSourceTable & "]"
                    Else
                        ' DataSource goes between single quotes as is, so the path must not
                        ' contain one.
                        sSQL = "INSERT INTO [" & sDestinationTable & "] IN '" & moConnection.DataSource & "' SELECT * FROM [" & sSourceTable & "]"
                    End If
                Else
                    'Destination table does not exists
                    If bSameDB Then
                        sSQL = "SELECT * INTO [" & sDestinationTable & "] FROM [" & sSourceTable & "]"
                    Else
                        sSQL = "SELECT * INTO [" & sDestinationTable & "] IN '" & moConnection.DataSource & "' FROM [" & sSourceTable & "]"
                    End If
                End If
                oDBSource.ExecuteNonQuery(sSQL)
            End If

            oDBSource.Close()

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErrStack)
            hr = Err.Number
            LogError(ex, hr, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrStack)
        End Try

    End Sub

#End Region


#Region "Data validation"

    Private Function IsDBStringType(ByVal nDBType As OleDb.OleDbType) As Boolean
        Return nDBType = OleDb.OleDbType.BSTR _
               Or nDBType = OleDb.OleDbType.VarChar _
               Or nDBType = OleDb.OleDbType.VarWChar _
               Or nDBType = OleDb.OleDbType.Char _
               Or nDBType = OleDb.OleDbType.WChar
    End Function

    ''' <summary>
    ''' Decimal and Currency are not listed, so their default values are never compared.
    ''' </summary>
    Private Function IsDBNumericType(ByVal nDBType As OleDb.OleDbType) As Boolean
        Return nDBType = OleDb.OleDbType.Numeric _
               Or nDBType = OleDb.OleDbType.Integer _
               Or nDBType = OleDb.OleDbType.BigInt _
               Or nDBType = OleDb.OleDbType.SmallInt _
               Or nDBType = OleDb.OleDbType.TinyInt _
               Or nDBType = OleDb.OleDbType.UnsignedBigInt _
               Or nDBType = OleDb.OleDbType.UnsignedInt _
               Or nDBType = OleDb.OleDbType.UnsignedTinyInt _
               Or nDBType = OleDb.OleDbType.Single _
               Or nDBType = OleDb.OleDbType.Double
    End Function


    ''' <summary>
    ''' The values go into the template as given, so none may contain a semicolon. The application
    ''' name comes from AppName.
    ''' </summary>
    Public Shared Function FormatDSNSQL(ByVal sServer As String, ByVal sCatalog As String, _
                                        ByVal sUser As String, _
                                        ByVal sPassword As String) As String
        Dim hr As VbErrors
        Dim sErrStack As String = String.Empty

        Try
            Return String.Format(msDSN_SQL, sServer, sCatalog, sUser, sPassword, AppName())
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErrStack)
            hr = Err.Number
            LogError(ex, hr, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrStack)
        End Try
    End Function


    Public Shared Function FormatDSNJET(ByVal sDatabasePath As String) As String
        Dim hr As VbErrors
        Dim sErrStack As String = String.Empty

        Try
            Return String.Format(msDSN_JET, sDatabasePath)
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErrStack)
            hr = Err.Number
            LogError(ex, hr, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrStack)
        End Try
    End Function


    ''' <summary>
    ''' GetEntryAssembly is Nothing when the process was started from unmanaged code; the name of
    ''' this assembly is used then.
    ''' </summary>
    Private Shared Function AppName() As String
        If Not System.Reflection.Assembly.GetEntryAssembly() Is Nothing Then
            Return System.Reflection.Assembly.GetEntryAssembly.GetName().Name
        End If
        Return System.Reflection.Assembly.GetExecutingAssembly().GetName().Name
    End Function

#End Region


#Region "Hardware Data Writes"

    ''' <summary>
    ''' Rewrites sSQL in place through ByRef, so the caller's variable holds the converted text
    ''' afterwards.
    ''' </summary>
    Public Sub ConvertSQLToANSI92(ByRef sSQL As String)
        'This function converts the SQL syntax to the ANSI92 standard.
        Dim hr As VbErrors
        Dim sErrStack As String = String.Empty

        Try
            CUtility.ConvertSQLToANSI92Shared(sSQL)

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErrStack)
            hr = Err.Number
            LogError(ex, hr, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrStack)
        End Try
    End Sub

#End Region


#End Region

End Class
