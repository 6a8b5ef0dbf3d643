''' <summary>
''' The results and settings stores the suite keeps through DAO, on real files: tables made with Jet SQL and through
''' table definitions, a stored parameter query, Seek on an index and dynaset edits read back after reopening the file.
''' </summary>
Public Class DaoStoreTests

    ''' <summary>
    ''' Each call gives a new file name under the temp path with the given extension. Each test
    ''' deletes its file as its last step.
    ''' </summary>
    Private Shared Function NewPath(ByVal sExtension As String) As String
        Return IO.Path.Combine(IO.Path.GetTempPath(), "dao_" & Guid.NewGuid().ToString("N") & sExtension)
    End Function

    <Fact>
    Public Sub ConditionsAreNumberedByTheStoredQueryAndFoundBySeek()
        Dim sPath As String = NewPath(".otr")
        Dim oEngine As New dao.DBEngine
        ' The locale string is DAO's general collating order. Text compares under it ignore case,
        ' and the Seek for "rsi < 30" and the duplicate "b" key in the later test rely on that.
        Dim oDB As dao.Database = oEngine.CreateDatabase(sPath, ";LANGID=0x0409;CP=1252;COUNTRY=0")
        ' COUNTER is a Jet autonumber that counts up from 1 in insert order, so "Close > Open"
        ' gets 1 and "RSI < 30" gets 2.
        oDB.Execute("CREATE TABLE [ConditionInfo] ([Condition] TEXT(255) NOT NULL, [ConditionIndex] COUNTER NOT NULL, Primary Key ([Condition]))")
        oDB.Execute("Create Index [ConditionInfo_SEEK_CONDITIONS] ON [ConditionInfo] ([Condition]);")
        oDB.Execute("Create Index [ConditionInfo_SEEK_INDEX] ON [ConditionInfo] ([ConditionIndex]);")
        ' The stored query takes only the condition text. ConditionIndex is filled by the counter,
        ' so each Execute numbers the next row.
        oDB.CreateQueryDef("ConditionInfo_INSERT_CONDITION", "Parameters [parCondition] Text; Insert Into [ConditionInfo] ([Condition]) Values([parCondition]);")
        oDB.Close()

        ' Reopening the file shows that the table, both indexes and the query definition were
        ' stored, not just held by the first connection.
        oDB = oEngine.OpenDatabase(sPath, False, False)
        Dim oQuery As dao.QueryDef = oDB.QueryDefs("ConditionInfo_INSERT_CONDITION")
        For Each sCondition As String In {"Close > Open", "RSI < 30"}
            oQuery.Parameters("parCondition").Value = sCondition
            oQuery.Execute()
        Next

        ' Seek works only on a table-type recordset that has its Index set, hence dbOpenTable and
        ' the Index assignment that follows.
        Dim oRS As dao.Recordset = oDB.OpenRecordset("ConditionInfo", dao.RecordsetTypeEnum.dbOpenTable)
        oRS.Index = "ConditionInfo_SEEK_CONDITIONS"
        oRS.Seek("=", "rsi < 30")
        Assert.False(oRS.NoMatch)
        Assert.Equal(2, oRS.Fields("ConditionIndex").Value)
        oRS.Seek("=", "Volume > 0")
        Assert.True(oRS.NoMatch)

        ' A row added after the open is found by the next Seek, as on a Jet table.
        oQuery.Parameters("parCondition").Value = "Volume > 0"
        oQuery.Execute()
        oRS.Seek("=", "Volume > 0")
        Assert.False(oRS.NoMatch)
        oRS.Index = "ConditionInfo_SEEK_INDEX"
        ' With "<=", DAO's Seek searches the index from the high end and stops at the last key not
        ' above the value. With keys 1, 2 and 3 it lands on 2, "RSI < 30".
        oRS.Seek("<=", 2)
        Assert.Equal("RSI < 30", oRS.Fields("Condition").Value)
        oRS.Close()
        oDB.Close()
        IO.File.Delete(sPath)
    End Sub

    <Fact>
    Public Sub SettingsRowsAreFoundEditedAddedAndReadBackFromTheFile()
        Dim sPath As String = NewPath(".otd")
        Dim oEngine As New dao.DBEngine
        Dim oDB As dao.Database = oEngine.CreateDatabase(sPath, ";LANGID=0x0409;CP=1252;COUNTRY=0")
        oDB.Execute("CREATE TABLE [Ini] ([Section] TEXT(255) NOT NULL, [Item] TEXT(255) NOT NULL, [Type] INT NOT NULL, [DataBoolean] BIT, [DataDate] DATETIME, [DataString] MEMO, Primary Key([Section], [Item]))")
        oDB.Execute("INSERT INTO [Ini] ([Section], [Item], [Type], [DataString]) Values('Default', 'Version', 4, '1.0')")

        ' FindFirst, Edit and AddNew need a dynaset; Seek is not available on a recordset opened
        ' from a SELECT.
        Dim oRS As dao.Recordset = oDB.OpenRecordset("SELECT * FROM [Ini] ORDER BY Section ASC, Item ASC", dao.RecordsetTypeEnum.dbOpenDynaset)
        ' The criteria use Jet SQL compares, so 'DEFAULT' and 'version' match the row stored as
        ' 'Default' and 'Version'.
        oRS.FindFirst("Section='DEFAULT' AND Item='version'")
        Assert.False(oRS.NoMatch)
        oRS.Edit()
        oRS.Fields("DataString").Value = "2.0"
        ' Update commits the Edit; moving off the record before Update would drop the change.
        oRS.Update()
        oRS.FindFirst("Section='Window' AND Item='Maximized'")
        Assert.True(oRS.NoMatch)
        oRS.AddNew()
        oRS.Fields("Section").Value = "Window"
        oRS.Fields("Item").Value = "Maximized"
        oRS.Fields("Type").Value = 1
        oRS.Fields("DataBoolean").Value = True
        ' VB date literals always read month first, whatever the culture, and the Jet literal in
        ' the query below does the same.
        oRS.Fields("DataDate").Value = #3/4/2021 5:06:07 PM#
        oRS.Update()
        oRS.Close()
        oDB.Close()

        oDB = oEngine.OpenDatabase(sPath, False, False, Nothing)
        oRS = oDB.OpenRecordset("SELECT * FROM [Ini] WHERE [DataBoolean] = True AND [DataDate] > #01/01/2021#")
        Assert.False(oRS.EOF)
        Assert.Equal(True, oRS.Fields("DataBoolean").Value)
        Assert.Equal(#3/4/2021 5:06:07 PM#, oRS.Fields("DataDate").Value)
        oRS.Close()
        ' Jet's LIKE uses * as its wildcard, not %.
        oRS = oDB.OpenRecordset("SELECT [DataString] FROM [Ini] WHERE [Item] LIKE 'Ver*'")
        Assert.Equal("2.0", oRS.Fields(0).Value)
        oRS.Delete()
        oRS.MoveNext()
        Assert.True(oRS.EOF)
        oRS.Close()
        ' Opened by table name, this is a table-type recordset, whose RecordCount is exact: the
        ' Version row is gone, and only the Window row added above remains.
        Assert.Equal(1, oDB.OpenRecordset("Ini").RecordCount)
        oDB.Close()
        IO.File.Delete(sPath)
    End Sub

    <Fact>
    Public Sub TablesBuiltFromDefinitionsKeepTheirFieldsDefaultsAndIndexes()
        Dim sPath As String = NewPath(".otp")
        Dim oDB As dao.Database = New dao.DBEngine().CreateDatabase(sPath, ";LANGID=0x0409;CP=1252;COUNTRY=0")
        ' The fields are appended before the TableDef itself, since DAO will not append a table
        ' that has no fields.
        Dim oTable As New dao.TableDef
        oTable.Name = "ProfileLists"
        Dim oField As dao.Field = oTable.CreateField("ListId", dao.DataTypeEnum.dbText)
        oField.Size = 255
        oTable.Fields.Append(oField)
        oField = oTable.CreateField("IsEnabled", dao.DataTypeEnum.dbBoolean)
        oField.Required = True
        oField.DefaultValue = True
        oTable.Fields.Append(oField)
        oDB.TableDefs.Append(oTable)
        oDB.Execute("CREATE UNIQUE INDEX ListIdIndex ON ProfileLists ([ListId] ASC) WITH DISALLOW NULL ")
        ' A field can still be appended through the stored definition after the table exists; Rank
        ' becomes its third field.
        oDB.TableDefs("ProfileLists").Fields.Append(oDB.TableDefs("ProfileLists").CreateField("Rank", dao.DataTypeEnum.dbLong))

        oDB.Execute("INSERT INTO ProfileLists (ListId, Rank) VALUES ('B', 2)")
        ' Under case-insensitive compares, 'b' duplicates the unique key 'B'. Without
        ' dbFailOnError, Execute drops the row silently and RecordsAffected is 0; with it, the
        ' next insert raises a COMException.
        oDB.Execute("INSERT INTO ProfileLists (ListId, Rank) VALUES ('b', 3)")
        Assert.Equal(0, oDB.RecordsAffected)
        Assert.Throws(Of Runtime.InteropServices.COMException)(Sub() oDB.Execute("INSERT INTO ProfileLists (ListId) VALUES ('B')", dao.RecordsetOptionEnum.dbFailOnError))

        ' Finding the definition by name ignores case here.
        Dim oDefinition As dao.TableDef = oDB.TableDefs("profilelists")
        Assert.Equal(3, oDefinition.Fields.Count)
        Assert.Equal(dao.DataTypeEnum.dbBoolean, oDefinition.Fields("IsEnabled").Type)
        Assert.Equal("ListIdIndex", oDefinition.Indexes(0).Name)
        Dim oRS As dao.Recordset = oDB.OpenRecordset("ProfileLists")
        oRS.Index = "ListIdIndex"
        oRS.Seek("=", "b")
        ' IsEnabled reads True from its DefaultValue, since no insert set it. Rank 2 shows that
        ' seeking "b" found the 'B' row.
        Assert.Equal(True, oRS.Fields("IsEnabled").Value)
        Assert.Equal(2, oRS.Fields("Rank").Value)
        oRS.Close()
        oDB.TableDefs.Delete("ProfileLists")
        Assert.Equal(0, oDB.TableDefs.Count)
        oDB.Close()
        IO.File.Delete(sPath)
    End Sub

End Class
