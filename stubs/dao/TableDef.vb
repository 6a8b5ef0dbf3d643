' Stands in for DAO (the Jet/Access COM data objects): table, index and query definitions and the collections that
' hold them, kept in the SQLite file's own schema (query definitions in a table of their own).

''' <summary>A DAO collection: items by position or by name (any case), Count, Append, Delete, Refresh, For Each.</summary>
Public Class DaoCollection(Of T As Class)
    Implements IEnumerable
    Friend moItems As New List(Of T)
    Private ReadOnly mfnName As Func(Of T, String)

    Friend Sub New(ByVal fnName As Func(Of T, String))
        mfnName = fnName
    End Sub

    ''' <summary>
    ''' An integer position outside the list raises .NET's ArgumentOutOfRangeException here. DAO
    ''' raises error 3265 ("Item not found in this collection.") for a bad position as well as for a
    ''' bad name.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal Index As Object) As T
        Get
            If TypeOf Index Is String Then
                For Each oItem As T In moItems
                    If String.Compare(mfnName(oItem), CStr(Index), True) = 0 Then Return oItem
                Next
                Throw Database.DaoError(3265, "Item not found in this collection.")
            End If
            Return moItems(CInt(Index))
        End Get
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            Return moItems.Count
        End Get
    End Property

    Public Overridable Sub Append(ByVal [Object] As Object)
        moItems.Add(CType([Object], T))
    End Sub

    Public Overridable Sub Delete(ByVal Name As String)
        moItems.Remove(Item(Name))
    End Sub

    ''' <summary>
    ''' Refresh does nothing in this base collection, so the Fields, Indexes and Properties
    ''' collections keep whatever they already hold. DAO rereads the collection from the database.
    ''' </summary>
    Public Overridable Sub Refresh()
    End Sub

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return moItems.GetEnumerator()
    End Function
End Class

Public Class [Property]
    Public Property Name As String
    Public Property Type As Integer
    Public Property Value As Object
End Class

Public Class Parameter
    Public Property Name As String
    Public Property Value As Object
End Class

''' <summary>Fields of a recordset, a table definition or an index. On a stored table, Append and Delete alter it.</summary>
Public Class Fields
    Inherits DaoCollection(Of Field)
    Private ReadOnly moTable As TableDef

    Friend Sub New(ByVal oTable As TableDef)
        MyBase.New(Function(o) o.Name)
        moTable = oTable
    End Sub

    Public Overrides Sub Append(ByVal [Object] As Object)
        Dim oField As Field = CType([Object], Field)
        If moTable IsNot Nothing AndAlso moTable.moDB IsNot Nothing Then
            moTable.moDB.Run("ALTER TABLE [" & moTable.Name & "] ADD COLUMN " & oField.ColumnDef(oField.DefaultLiteral().Length > 0), Nothing)
        End If
        MyBase.Append(oField)
    End Sub

    Public Overrides Sub Delete(ByVal Name As String)
        If moTable IsNot Nothing AndAlso moTable.moDB IsNot Nothing Then
            ' A date column's triggers (Database.AddDateTriggers) go first: SQLite drops no column a trigger names.
            moTable.moDB.Run("DROP TRIGGER IF EXISTS [" & moTable.Name & "_" & Name & "_INSERT_DATE]; DROP TRIGGER IF EXISTS [" & moTable.Name & "_" & Name & "_UPDATE_DATE]", Nothing)
            moTable.moDB.Run("ALTER TABLE [" & moTable.Name & "] DROP COLUMN [" & Name & "]", Nothing)
        End If
        MyBase.Delete(Name)
    End Sub
End Class

Public Class Index
    Public Property Name As String
    Friend ReadOnly Fields As New Fields(Nothing)
End Class

''' <summary>A table; one made by CreateTableDef or New exists in the file once appended to TableDefs.</summary>
Public Class TableDef
    Friend moDB As Database
    Private moFields As Fields
    Private moIndexes As DaoCollection(Of Index)
    Public Property Name As String
    Public Property Connect As String = ""
    Public Property SourceTableName As String = ""

    Public Sub New()
    End Sub

    Friend Sub New(ByVal oDB As Database, ByVal sName As String)
        moDB = oDB
        Name = sName
    End Sub

    Public ReadOnly Property Fields() As Fields
        Get
            If moFields Is Nothing Then
                moFields = New Fields(Me)
                If moDB IsNot Nothing Then
                    Using oCmd As SqliteCommand = moDB.Command("PRAGMA table_info([" & Name & "])", Nothing), oRd As SqliteDataReader = oCmd.ExecuteReader()
                        Do While oRd.Read()
                            Dim sType As String = CStr(oRd("type"))
                            Dim oSize As Match = Regex.Match(sType, "\((\d+)")
                            moFields.moItems.Add(New Field With {.Name = CStr(oRd("name")), .Type = Database.FieldType(sType), .Required = CLng(oRd("notnull")) <> 0,
                                                 .Size = CInt(IIf(oSize.Success, oSize.Groups(1).Value, 0)), .DefaultValue = oRd("dflt_value")})
                        Loop
                    End Using
                End If
            End If
            Return moFields
        End Get
    End Property

    Public ReadOnly Property Indexes() As DaoCollection(Of Index)
        Get
            If moIndexes Is Nothing Then
                moIndexes = New DaoCollection(Of Index)(Function(o) o.Name)
                If moDB IsNot Nothing Then moIndexes.moItems.AddRange(moDB.IndexList(Name))
            End If
            Return moIndexes
        End Get
    End Property

    ''' <summary>When the table's design last changed (made here); for a table from elsewhere, the file's last write.</summary>
    Public ReadOnly Property LastUpdated() As Date
        Get
            If moDB.Exists(Database.TABLE_TIMES) Then
                Using oCmd As SqliteCommand = moDB.Command("SELECT [LastUpdated] FROM [" & Database.TABLE_TIMES & "] WHERE [Name] = @p0", {Name})
                    Dim oValue As Object = oCmd.ExecuteScalar()
                    If oValue IsNot Nothing Then Return CDate(Database.FromStore(oValue, DataTypeEnum.dbDate))
                End Using
            End If
            Return File.GetLastWriteTime(Database.MapPath(moDB.Name))
        End Get
    End Property

    Public Function CreateField(Optional ByVal Name As Object = Nothing, Optional ByVal Type As Object = Nothing, Optional ByVal Size As Object = Nothing) As Field
        Dim oField As New Field With {.Name = CStr(Name)}
        If Type IsNot Nothing AndAlso Not TypeOf Type Is Reflection.Missing Then oField.Type = CType(CInt(Type), DataTypeEnum)
        If IsNumeric(Size) Then oField.Size = CInt(Size)
        Return oField
    End Function

    ''' <summary>Creates the table (or, for a linked one, attaches its file and shows its table under this name).</summary>
    Friend Sub Create(ByVal oDB As Database)
        If Connect.Length > 0 Then
            Dim sAlias As String = "link_" & Name
            oDB.Run("ATTACH DATABASE @p0 AS [" & sAlias & "]", {Database.MapPath(Regex.Match(Connect, "DATABASE=([^;]*)", RegexOptions.IgnoreCase).Groups(1).Value)})
            oDB.Run("CREATE TEMP VIEW [" & Name & "] AS SELECT * FROM [" & sAlias & "].[" & SourceTableName & "]", Nothing)
        Else
            Dim asColumns As New List(Of String)
            For Each oField As Field In Fields
                asColumns.Add(oField.ColumnDef(True))
            Next
            oDB.Run("CREATE TABLE [" & Name & "] (" & String.Join(", ", asColumns) & ")", Nothing)
        End If
        moDB = oDB
    End Sub
End Class

Public Class TableDefs
    Inherits DaoCollection(Of TableDef)
    Private ReadOnly moDB As Database

    Friend Sub New(ByVal oDB As Database)
        MyBase.New(Function(o) o.Name)
        moDB = oDB
        Refresh()
    End Sub

    ''' <summary>The file's tables and the linked tables of this session.</summary>
    Public Overrides Sub Refresh()
        moItems.Clear()
        Using oCmd As SqliteCommand = moDB.Command("SELECT name FROM sqlite_master WHERE type = 'table' AND name NOT LIKE 'sqlite!_%' ESCAPE '!' AND name NOT LIKE 'MSysDao%'" &
                                                   " UNION ALL SELECT name FROM sqlite_temp_master WHERE type = 'view' ORDER BY 1", Nothing), oRd As SqliteDataReader = oCmd.ExecuteReader()
            Do While oRd.Read()
                moItems.Add(New TableDef(moDB, oRd.GetString(0)))
            Loop
        End Using
    End Sub

    Public Overrides Sub Append(ByVal [Object] As Object)
        CType([Object], TableDef).Create(moDB)
        MyBase.Append([Object])
    End Sub

    Public Overrides Sub Delete(ByVal Name As String)
        Dim oTD As TableDef = Item(Name)
        If oTD.Connect.Length > 0 OrElse moDB.Exists(oTD.Name, True) Then
            moDB.Run("DROP VIEW temp.[" & oTD.Name & "]", Nothing)
            moDB.Run("DETACH DATABASE [link_" & oTD.Name & "]", Nothing)
        Else
            moDB.Run("DROP TABLE [" & oTD.Name & "]", Nothing)
        End If
        moItems.Remove(oTD)
    End Sub
End Class

''' <summary>A stored (or, without a name, temporary) query; its [names] that are no column or table are parameters.</summary>
Public Class QueryDef
    Private ReadOnly moDB As Database
    Friend ReadOnly msSQL As String
    Private moParameters As DaoCollection(Of Parameter)
    Public Property Name As String

    Friend Sub New(ByVal oDB As Database, ByVal sName As String, ByVal sSQL As String)
        moDB = oDB
        Name = sName
        msSQL = sSQL
    End Sub

    Public ReadOnly Property Parameters() As DaoCollection(Of Parameter)
        Get
            If moParameters Is Nothing Then
                moParameters = New DaoCollection(Of Parameter)(Function(o) o.Name)
                Dim oDeclared As Match = Regex.Match(msSQL, "^\s*PARAMETERS\s+([^;]*);", RegexOptions.IgnoreCase)
                For Each sDeclared As String In oDeclared.Groups(1).Value.Split(","c)
                    Dim oName As Match = Regex.Match(sDeclared, "^\s*(\[([^\]]+)\]|(\w+))")
                    If oName.Success Then moParameters.moItems.Add(New Parameter With {.Name = oName.Groups(2).Value & oName.Groups(3).Value})
                Next
                Dim oKnown As HashSet(Of String) = moDB.KnownNames()
                For Each oUsed As Match In Regex.Matches(msSQL.Substring(oDeclared.Length), "\[([^\]]+)\]")
                    Dim sUsed As String = oUsed.Groups(1).Value
                    If Not oKnown.Contains(sUsed) AndAlso Not moParameters.moItems.Exists(Function(o) String.Compare(o.Name, sUsed, True) = 0) Then
                        moParameters.moItems.Add(New Parameter With {.Name = sUsed})
                    End If
                Next
            End If
            Return moParameters
        End Get
    End Property

    Private Function Translated(ByRef aoValues As List(Of Object)) As String
        Dim asNames As New List(Of String)
        aoValues = New List(Of Object)
        For Each oParameter As Parameter In Parameters
            asNames.Add(oParameter.Name)
            aoValues.Add(oParameter.Value)
        Next
        Return Database.Translate(msSQL, asNames)
    End Function

    Public Sub Execute(Optional ByVal Options As Object = Nothing)
        Dim aoValues As List(Of Object) = Nothing
        moDB.RunAction(Translated(aoValues), aoValues, Options)
    End Sub

    ''' <summary>
    ''' LockEdit is ignored, unlike in DAO, where it chooses the recordset's locking. Of Options,
    ''' only the dbReadOnly flag has any effect, and it takes effect in Recordset.
    ''' </summary>
    Public Function OpenRecordset(Optional ByVal Type As Object = Nothing, Optional ByVal Options As Object = Nothing, Optional ByVal LockEdit As Object = Nothing) As Recordset
        Dim aoValues As List(Of Object) = Nothing
        Dim eType As RecordsetTypeEnum = RecordsetTypeEnum.dbOpenDynaset
        If IsNumeric(Type) Then eType = CType(CInt(Type), RecordsetTypeEnum)
        Return New Recordset(moDB, Translated(aoValues), aoValues, eType, Options)
    End Function
End Class

Public Class QueryDefs
    Inherits DaoCollection(Of QueryDef)
    Private ReadOnly moDB As Database

    Friend Sub New(ByVal oDB As Database)
        MyBase.New(Function(o) o.Name)
        moDB = oDB
        Refresh()
    End Sub

    Public Overrides Sub Refresh()
        moItems.Clear()
        If Not moDB.Exists(Database.QUERY_TABLE) Then Exit Sub
        Using oCmd As SqliteCommand = moDB.Command("SELECT [Name], [SQL] FROM [" & Database.QUERY_TABLE & "] ORDER BY [Name]", Nothing), oRd As SqliteDataReader = oCmd.ExecuteReader()
            Do While oRd.Read()
                moItems.Add(New QueryDef(moDB, oRd.GetString(0), oRd.GetString(1)))
            Loop
        End Using
    End Sub

    Public Overrides Sub Append(ByVal [Object] As Object)
        Dim oQD As QueryDef = CType([Object], QueryDef)
        If moItems.Exists(Function(o) String.Compare(o.Name, oQD.Name, True) = 0) Then Throw Database.DaoError(3012, "Object '" & oQD.Name & "' already exists.")
        moDB.Run("CREATE TABLE IF NOT EXISTS [" & Database.QUERY_TABLE & "] ([Name] TEXT COLLATE NOCASE PRIMARY KEY, [SQL] TEXT)", Nothing)
        moDB.Run("INSERT INTO [" & Database.QUERY_TABLE & "] ([Name], [SQL]) VALUES (@p0, @p1)", {oQD.Name, oQD.msSQL})
        MyBase.Append(oQD)
    End Sub

    Public Overrides Sub Delete(ByVal Name As String)
        moDB.Run("DELETE FROM [" & Database.QUERY_TABLE & "] WHERE [Name] = @p0", {Item(Name).Name})
        MyBase.Delete(Name)
    End Sub
End Class
