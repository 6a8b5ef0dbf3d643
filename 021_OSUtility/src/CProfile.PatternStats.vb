' Keeps pattern-statistics rows for each security in a set of numbered tables in the profile
' database, and adds or removes indicator column definitions in the Columns table of the profile
' and/or global config database. CheckPatternStatsSymbol creates a row in every strength table for
' a data point. UpdatePatternStats later writes results to one of those rows through a saved
' parameterized query that GetPatternStatsQuery builds once per table. DeletePatternStats clears a
' security's rows from every table. Errors that the native exception filter accepts are logged and
' swallowed, so the functions then return their default value (False or Nothing).
Imports dao
Imports EldeLin

Partial Public Class CProfile
    Implements EldeLin.IWorld
    Implements IDisposable
   
#Region "Configuration/ Profile Management Methods"

    '****
    ' Checks for Pattern Statistics for ODP record in Profile.
    ' creates a record if one does not exist
    '****
    Public Sub CheckPatternStatsSymbol(ByVal oDP As EldeLin.CNSDPBase)
        
        ' Passed to the exception filter and appended to the logged stack text.
        Dim xCode As String = String.Empty
        
        Try
            Dim rs As Recordset
            Dim x As enuPatternPower
            Dim sql As String

            ' Runs x from 0 up to the value of enuPatternPower5, so each numbered strength table
            ' gets its own check.
            For x = 0 To enuPatternPower.enuPatternPower5
                ' A row is keyed by six fields: symbol, country, exchange, symbol type,
                ' periodicity and compression. Text values go through SQLFixup and numbers are
                ' concatenated directly. For x = 2 the table is PAT_STATS_TABLE & "2".
                sql = "Select * From [" & _
                    SQLFixup(PAT_STATS_TABLE & CStr(x)) & _
                    "] Where [Symbol] = '" & _
                    SQLFixup(oDP.Symbol) & "' AND" & _
                    "       [Country] = '" & _
                    SQLFixup(oDP.Country) & "' AND" & _
                    "       [Exchange] = '" & _
                    SQLFixup(oDP.Exchange) & "' AND" & _
                    "       [SymbolType] = " & _
                    CInt(oDP.SymbolType) & " AND" & _
                    "       [Periodicity] = " & _
                    oDP.Periodicity & " AND" & _
                    "       [Compression] = " & _
                    oDP.Compression


                rs = goGlobals.gdbProfile.OpenRecordset(sql)

                ' EOF right after opening means no row matches, so a row is added only when one is
                ' missing and repeated calls never create duplicates.
                If rs.EOF Then
                    rs.AddNew()
                    rs.Fields("Symbol").Value = oDP.Symbol
                    rs.Fields("Country").Value = oDP.Country
                    rs.Fields("Exchange").Value = oDP.Exchange
                    rs.Fields("SymbolType").Value = oDP.SymbolType
                    rs.Fields("Periodicity").Value = oDP.Periodicity
                    rs.Fields("Compression").Value = oDP.Compression
                    rs.Fields("STR").Value = enuPatternPower.enuPatternPowerToolbarDefined  'STR set to enuPatternPower.enuPatternPowerToolbarDefined is the ODP for this symbol
                    rs.Fields("PD").Value = enuPatternDirection.enuNone 'unknown
                    ' Commits the added row; closing the recordset without Update would discard
                    ' it.
                    rs.Update(1, False)
                End If
                ' Closed on each pass, so only one recordset is open at a time.
                rs.Close()
            Next x


        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), xCode)
            ' An error partway through the loop skips the remaining tables, and the caller is not
            ' told.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & xCode, False)
        End Try
    End Sub

    '****
    ' returns Pattern Statistics Table Name for specified Strength
    '****
    Public Function GetPatStatTableName(ByVal nStr As Integer) As String
        Dim sName As String
        Dim xcode As String = String.Empty

        Try
            ' For example, nStr = 3 gives PAT_STATS_TABLE & "3", the same naming the other methods
            ' use; after a logged error the function returns Nothing.
            sName = PAT_STATS_TABLE & nStr

            Return sName

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), xcode)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & xcode, False)
        End Try
    End Function

    '*****
    ' Deletes statistics for the specified security
    '****
    Public Sub DeletePatternStats(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As EldeLin.enuSymbolType)
        Dim xCode As String = String.Empty

        Try
            Dim sql As String
            Dim x As enuPatternPower

            ' Covers the same table range as CheckPatternStatsSymbol. Periodicity and compression
            ' are not filtered, so rows for every periodicity of the security are removed.
            For x = 0 To enuPatternPower.enuPatternPower5
                sql = "Delete From [" & _
                   SQLFixup(PAT_STATS_TABLE & CStr(x)) & _
                   "] Where [Symbol] = '" & _
                   SQLFixup(sSymbol) & "' AND" & _
                   "       [Country] = '" & _
                   SQLFixup(sCountry) & "' AND" & _
                   "       [Exchange] = '" & _
                   SQLFixup(sExchange) & "' AND" & _
                   "       [SymbolType] = " & _
                   CInt(nSymbolType)

                ' A table with no matching rows simply deletes nothing.
                goGlobals.gdbProfile.Execute(sql)
            Next x

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), xCode)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & xCode, False)
        End Try
    End Sub

    '****
    '*  this is a simple wrapper to update the pattern stats table
    '   for a given data point and Strength.
    '****
    Public Sub UpdatePatternStats(ByVal oDP As EldeLin.CNSDPBase, ByVal nStrength As EldeLin.enuPatternPower, ByVal sFinalPattern As String, ByVal nFinalStrength As EldeLin.enuPatternPower, ByVal sFinalShortName As String, ByVal nFinalDirection As EldeLin.enuPatternDirection)
        Dim xCode As String = String.Empty

        Try
            ' The table name is built from the strength's integer value, and the saved query for
            ' that table is fetched or created.
            Dim oQDef As QueryDef = GetPatternStatsQuery(PAT_STATS_TABLE & CInt(nStrength))
            With oQDef
                .Parameters("parSymbol").Value = oDP.Symbol
                .Parameters("parCountry").Value = oDP.Country
                .Parameters("parExchange").Value = oDP.Exchange
                .Parameters("parSymbolType").Value = oDP.SymbolType
                .Parameters("parPeriodicity").Value = oDP.Periodicity
                .Parameters("parCompression").Value = oDP.Compression
                .Parameters("parPatternName").Value = sFinalPattern
                .Parameters("parPatternShortName").Value = sFinalShortName
                .Parameters("parPatternStrength").Value = nFinalStrength
                .Parameters("parPatternDirection").Value = nFinalDirection
                ' Bar count is always written as 0 here.
                .Parameters("parPatternBars").Value = 0
                ' This only updates an existing row. If CheckPatternStatsSymbol was not called
                ' first for the same keys, no row matches and nothing is stored. dbFailOnError
                ' makes a failed update raise into the Catch below.
                .Execute(RecordsetOptionEnum.dbFailOnError)
            End With

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), xCode)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & xCode, False)
        End Try
    End Sub

    ''' <summary>
    ''' Looks up a saved query named "UpdatePatternStats_" plus the table name and creates it when
    ''' absent. Each table therefore gets exactly one stored query, reused on later calls.
    ''' </summary>
    Private Function GetPatternStatsQuery(ByVal sTableName As String) As QueryDef
        Dim x As Integer
        Dim sName As String
        Dim sSql As String

        sName = "UpdatePatternStats_" & sTableName

        ' Scans by name with a case-insensitive comparison, so a query saved under different
        ' casing is still found.
        For x = 0 To goGlobals.gdbProfile.QueryDefs.Count - 1
            If StrComp(goGlobals.gdbProfile.QueryDefs(x).Name, sName, CompareMethod.Text) = 0 Then
                GetPatternStatsQuery = goGlobals.gdbProfile.QueryDefs(sName)
                Exit Function
            End If
        Next x

        ' The Jet PARAMETERS clause; these names must match the ones UpdatePatternStats assigns.
        sSql = "Parameters [parSymbol] Text, [parCountry] Text, [parExchange] Text," & _
            "            [parSymbolType] Int, [parPeriodicity] Int, [parCompression] Int," & _
            "            [parPatternName] Text, [parPatternShortName] Text," & _
            "            [parPatternStrength] Int, [parPatternDirection] Int"

        sSql = sSql & ", [parPatternBars] Int"
        
        ' The table name is fixed into the query text, which is why each strength table needs its
        ' own saved query.
        sSql = sSql & "; Update [" & SQLFixup(sTableName) & "] Set [PName] = [parPatternName], [PAT] = [parPatternShortName], " & _
            "    [STR] = [parPatternStrength], [PD] = [parPatternDirection] "

        sSql = sSql & ", [PBars] = [parPatternBars]  "

        sSql = sSql & "Where [Symbol] = [parSymbol] AND [Country] = [parCountry] AND [Exchange] = [parExchange] AND [SymbolType] = [parSymbolType] And" & _
            " [Periodicity] = [parPeriodicity] AND [Compression] = [parCompression];"

        ' A named CreateQueryDef stores the query in the profile database's QueryDefs, so the scan
        ' above finds it next time.
        Return goGlobals.gdbProfile.CreateQueryDef(sName, sSql)

    End Function

    ''' <summary>
    ''' Inserts or updates an indicator column definition in the profile and/or global Columns
    ''' table, as selected by bProfile and bGlobal. Returns True when finished and False after a
    ''' logged error.
    ''' </summary>
    Public Function AddIndicatorColumnToConfigDatabase(ByVal sDatabaseField As String, ByVal sColumnName As String, ByVal sDescription As String, _
                                                       ByVal nPosition As Integer, ByVal sSettings As String, ByVal bProfile As Boolean, ByVal bGlobal As Boolean, ByVal bEasyView As Boolean) As Boolean Implements IWorld.AddIndicatorColumnToConfigDatabase
        Dim xcode As String = String.Empty

        Dim rsCols As Recordset = Nothing
        Dim rsCols2 As Recordset = Nothing

        Try
            Dim sSql As String
            Dim sSql2 As String

            ' Both recordsets hold only Class 'I' rows. A Field value that exists only on another
            ' class counts as no match, so a new row is inserted.
            sSql = "SELECT * From [Columns] WHERE [Class]='I'"
            If bProfile Then
                rsCols = goGlobals.gdbProfile.OpenRecordset(sSql)
            End If

            If bGlobal Then
                rsCols2 = goGlobals.gdbConfig.OpenRecordset(sSql)
            End If
            ' New rows get Class I, mode A, period P, width 750, data type 6 and data width
            ' LIMITBARSDAILYDEFAULT. nPosition goes into the symbol-type FL column, or into FLEasy
            ' when bEasyView is set.
            sSql = "INSERT INTO [Columns] ([Class],[ProfileMode],[Period],[Field],[Description],[Column],[Memo],[Width],[DataType],[DataWidth],[" & msSymbolType & _
                "],[" & msSymbolType & TIIf(bEasyView, "FLEasy", "FL") & "],[RequiredFL],[NirvSys]) VALUES('I','A','P','" & _
                SQLFixup(sDatabaseField) & "','" & _
                SQLFixup(sDescription) & "','" & _
                SQLFixup(sColumnName) & "','" & _
                SQLFixup(sSettings) & "'" & _
                ",750," & 6 & "," & LIMITBARSDAILYDEFAULT & ",-1," & nPosition & ",0,-1)"
            ' Updating an existing row changes only the description, column name, settings memo
            ' and data width; position and width stay as they were.
            sSql2 = "UPDATE [Columns] SET [Description]='" & SQLFixup(sDescription) & _
                "',[Column]='" & SQLFixup(sColumnName) & _
                "',[Memo]='" & SQLFixup(sSettings) & _
                "',[DataWidth]=" & LIMITBARSDAILYDEFAULT & _
                " WHERE [Field]='" & SQLFixup(sDatabaseField) & "' AND [Class]='I'"
            ' Each database decides insert or update from its own recordset, so one database can
            ' insert while the other updates.
            If bProfile Then
                rsCols.FindFirst("[Field]='" & SQLFixup(sDatabaseField) & "'")
                If rsCols.NoMatch Then
                    goGlobals.gdbProfile.Execute(sSql)
                Else
                    goGlobals.gdbProfile.Execute(sSql2)
                End If
            End If

            If bGlobal Then
                rsCols2.FindFirst("[Field]='" & SQLFixup(sDatabaseField) & "'")
                If rsCols2.NoMatch Then
                    goGlobals.gdbConfig.Execute(sSql)
                Else
                    goGlobals.gdbConfig.Execute(sSql2)
                End If
            End If

            Return True
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), xcode)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & xcode, False)
        Finally
            ' Runs on success and on error; a recordset stays Nothing when its flag was off.
            If rsCols IsNot Nothing Then rsCols.Close()
            If rsCols2 IsNot Nothing Then rsCols2.Close()
        End Try
    End Function

    ''' <summary>
    ''' Either deletes the column row or hides it by zeroing its position, and applies the same
    ''' statement to each database the flags select.
    ''' </summary>
    Public Function RemoveColumnFromConfigDatabase(ByVal sColumnName As String, ByVal bProfile As Boolean, ByVal bGlobal As Boolean, ByVal bEasyView As Boolean) As Boolean Implements IWorld.RemoveColumnFromConfigDatabase
        Dim xcode As String = String.Empty

        Try
            Dim rs As Recordset
            Dim sSql As String

            ' Only one database is read to decide: profile when bProfile is set, otherwise config.
            ' That decision is then applied to both.
            sSql = "Select * from [Columns] WHERE [Column]='" & SQLFixup(sColumnName) & "'"

            If bProfile Then
                rs = goGlobals.gdbProfile.OpenRecordset(sSql)
            Else
                rs = goGlobals.gdbConfig.OpenRecordset(sSql)
            End If

            ' Only the first matching row is examined. With no match the recordset is at EOF, so
            ' this field read fails before anything is changed.
            If Not IsDBNull(rs.Fields("Class").Value) AndAlso _
                ((StrComp(rs.Fields("Class").Value, "I", CompareMethod.Text) = 0) OrElse _
                (StrComp(rs.Fields("Class").Value, "E", CompareMethod.Text) = 0)) Then
                ' Indicator (I) and E rows are removed entirely, compared case-insensitively.
                sSql = "DELETE FROM [Columns] WHERE [Column]='" & SQLFixup(sColumnName) & "'"
            Else
                ' Other rows are kept and only hidden by setting the FL or FLEasy column for the
                ' current symbol type to 0.
                sSql = "UPDATE [Columns] SET [" & msSymbolType & TIIf(bEasyView, "FLEasy", "FL") & "] = 0 WHERE [Column]='" & SQLFixup(sColumnName) & "'"
            End If

            ' Closed before the statements run, so the recordset is not left open while the
            ' Columns table is changed.
            rs.Close()
            If bProfile Then
                goGlobals.gdbProfile.Execute(sSql)
            End If
            If bGlobal Then
                goGlobals.gdbConfig.Execute(sSql)
            End If

            Return True
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), xcode)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & xcode, False)
        End Try
    End Function
#End Region

End Class
