''' <summary>
''' The exchange manager as the host calls it (ITradePeriodMgr); the services that need no
''' ExchangeInfo database.
''' </summary>
Public Class TradePeriodMgrTests

    ''' <summary>
    ''' Builds a small database in the temp folder with a Version row and US and GB rows in
    ''' ExchangeInfo, Exchanges and Holidays, so two copies can differ only in version string and
    ''' content number.
    ''' </summary>
    Private Shared Function MakeDb(ByVal sVersion As String, ByVal nContent As Integer) As String
        ' A fresh Guid in the name gives each call its own file, so the user and install copies
        ' made in one test never share a path.
        Dim sPath As String = IO.Path.Combine(IO.Path.GetTempPath(), "exi" & Guid.NewGuid().ToString("N") & ".otd")
        Dim oDB As dao.Database = New dao.DBEngine().CreateDatabase(sPath, ";LANGID=0x0409;CP=1252;COUNTRY=0")
        oDB.Execute("CREATE TABLE [Version] ([Number] TEXT(50), [Content] INT)")
        oDB.Execute("INSERT INTO [Version] ([Number], [Content]) VALUES ('" & sVersion & "', " & nContent & ")")
        oDB.Execute("CREATE TABLE [ExchangeInfo] ([Country] TEXT(50), [Name] TEXT(50), [IndexOfTradeSession] INT, [FenveLio] BIT)")
        oDB.Execute("INSERT INTO [ExchangeInfo] VALUES ('US', 'NYSE', 10, False)")
        oDB.Execute("INSERT INTO [ExchangeInfo] VALUES ('GB', 'LSE', 10, False)")
        oDB.Execute("CREATE TABLE [Exchanges] ([Country] TEXT(50), [Name] TEXT(50))")
        oDB.Execute("INSERT INTO [Exchanges] VALUES ('US', 'NYSE')")
        oDB.Execute("INSERT INTO [Exchanges] VALUES ('GB', 'LSE')")
        oDB.Execute("CREATE TABLE [Holidays] ([Country] TEXT(50), [Exchange] TEXT(50), [FenveLio] BIT)")
        oDB.Execute("INSERT INTO [Holidays] VALUES ('US', '*', False)")
        oDB.Execute("INSERT INTO [Holidays] VALUES ('GB', 'LSE', False)")
        oDB.Close()
        Return sPath
    End Function

    ''' <summary>
    ''' Joins the first field of every row, each followed by a semicolon, so no rows give an empty
    ''' string and one GB row gives "GB;".
    ''' </summary>
    Private Shared Function Rows(ByVal sPath As String, ByVal sSQL As String) As String
        Dim oDB As dao.Database = New dao.DBEngine().OpenDatabase(sPath)
        Dim oRS As dao.Recordset = oDB.OpenRecordset(sSQL)
        Dim sRows As String = ""
        Do While Not oRS.EOF
            sRows &= CStr(oRS.Fields(0).Value) & ";"
            oRS.MoveNext()
        Loop
        oRS.Close()
        oDB.Close()
        Return sRows
    End Function

    <Fact>
    Public Sub CheckDatabaseVersionUpgradesAndComparesContent()
        ' The host stub process is put in place before the manager is made, as in the other
        ' exchange tests.
        modMain.goProcess = New Host.CHostProcess()
        ' The user copy is at PR3C and the install copy at PR3E, both with content 1, so only the
        ' version string differs.
        Dim sUser As String = MakeDb("OT2008 PR3C", 1)
        Dim sInstall As String = MakeDb("OT2008 PR3E", 1)
        Try
            Dim oMgr As New CTradePeriodMgr()
            ' After the upgrade the user file must carry the install version and keep only the GB
            ' rows in all three tables.
            Assert.True(oMgr.CheckDatabaseVersion(sUser, sInstall))
            Assert.Equal("OT2008 PR3E;", Rows(sUser, "SELECT [Number] FROM [Version]"))
            Assert.Equal("GB;", Rows(sUser, "SELECT [Country] FROM [ExchangeInfo]"))
            Assert.Equal("GB;", Rows(sUser, "SELECT [Country] FROM [Exchanges]"))
            Assert.Equal("GB;", Rows(sUser, "SELECT [Country] FROM [Holidays]"))
            ' Same version and content: nothing to do.
            Assert.False(oMgr.CheckDatabaseVersion(sUser, sInstall))
        Finally
            ' The deletes sit in Finally, so a failed assertion still removes both temp files.
            IO.File.Delete(sUser)
            IO.File.Delete(sInstall)
        End Try
    End Sub

    <Fact>
    Public Sub DefaultTimeZoneIdMapsWholeHourOffsets()
        Dim oMgr As New CTradePeriodMgr()
        ' Whole-hour GMT offsets map to zones: -5 gives Eastern, 0 GMT, 1 western Europe, 13
        ' Tonga, while 14 has no zone and gives -1.
        Assert.Equal(enuNSTimeZone.enuTZEastern, oMgr.DefaultTimeZoneId(-5))
        Assert.Equal(enuNSTimeZone.enuTZGMT, oMgr.DefaultTimeZoneId(0))
        Assert.Equal(enuNSTimeZone.enuTZWEurope, oMgr.DefaultTimeZoneId(1))
        Assert.Equal(enuNSTimeZone.enuTZTonga, oMgr.DefaultTimeZoneId(13))
        Assert.Equal(CType(-1, enuNSTimeZone), oMgr.DefaultTimeZoneId(14))
    End Sub
End Class
