Option Strict Off
Option Explicit On

Imports OSDataStoreAPI
Imports EldeLin
Imports System.Runtime.InteropServices
Imports OSUtility
Imports OSUtility.modUtilityMain
Imports OSUtility.modIni
Imports OSUtility.modDBUtils
Imports OSUtility.modAppUtils
Imports OSDataStoreAPI.modDataStoreAPI

Partial Public Class COrders

#Region "Private Variables"

#End Region


#Region "Advisor Functions"
    'Populates an array of COrdersData structures whose orders have the same symbol, strategy
    'name and satisfy the backtist filter; then filters this array by the advisor calculation
    'for a period and returns the resulting array back to the calling COrders class to
    'finish the filtering process
    Public Function FilterOrderData(ByVal sSymbol As String, ByVal nTestPeriod As EldeLin.enuTestPeriod, ByVal nOrderType As EldeLin.enuTradeTypes, ByVal bAdvisorFilter As Boolean, ByVal nAdvisorLevel As Integer) As COrderData()
        Dim sStackTrace As String = String.Empty
        Try
            'Make sure that the Array of Orders Data has the data has been populated BEFORE we begin the filtering process
            If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then
                ' Callers must handle Nothing here. Nothing is also what is returned after an
                ' error has been logged.
                Return Nothing
            End If

            'Make a deep copy of the orders array and then perform the filtering process
            Dim aoResults() As COrderData = New COrderData(maoOrderData.Length - 1) {}

            'Copy each order data entry into the new array
            For nIdx As Integer = 0 To maoOrderData.Length - 1
                ' Each element is cloned so the returned array never shares entries with
                ' maoOrderData. The filter chain can then narrow the copy while the cached orders
                ' stay whole for the next call.
                aoResults(nIdx) = maoOrderData(nIdx).Clone()
            Next

            'Filter the Order Data according to the symbol/backtest period passed into the function
            aoResults = FilterBySymbol(sSymbol, aoResults)
            aoResults = FilterByBackTest(nTestPeriod, aoResults)
            aoResults = FilterByOrderType(nOrderType, aoResults)
            If bAdvisorFilter Then
                ' An explicit advisor request uses nAdvisorLevel in place of mnAdvisorCutoff. The
                ' two levels are never both applied.
                aoResults = FilterByAdvisor(nAdvisorLevel, aoResults)
            Else
                ' A cutoff of zero or less means no default advisor filtering. Orders then pass on
                ' symbol, period and type alone.
                If mnAdvisorCutoff > 0 Then
                    aoResults = FilterByAdvisor(mnAdvisorCutoff, aoResults)
                End If
            End If

            'Send these results back to the calling program
            Return aoResults
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sStackTrace, False)
        End Try
    End Function

    'Populates an array of COrdersData structures whose orders have the same symbol, strategy
    'name and satisfy the backtest filter; then filters this array by the advisor calculation
    'for a period and returns the resulting array back to the calling COrders class to
    'finish the filtering process
    Public Function FilterOrderData(ByVal sSymbol As String, ByVal dMinDate As DateTime, ByVal dMaxDate As DateTime, ByVal nOrderType As EldeLin.enuTradeTypes, ByVal bAdvisorFilter As Boolean, ByVal nAdvisorLevel As Integer, ByVal bSimulation As Boolean) As COrderData()
        Dim sStackTrace As String = String.Empty
        Try
            'Make sure that the Array of Orders Data has the data has been populated BEFORE we begin the filtering process
            If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then
                Return Nothing
            End If

            'Make a deep copy of the orders array and then perform the filtering process
            Dim aoResults() As COrderData = New COrderData(maoOrderData.Length - 1) {}

            'Copy each order data entry into the new array
            For nIdx As Integer = 0 To maoOrderData.Length - 1
                aoResults(nIdx) = maoOrderData(nIdx).Clone()
            Next

            'Filter the Order Data according to the symbol/date range passed into the function
            aoResults = FilterBySymbol(sSymbol, aoResults)
            ' bSimulation is passed to the date filter unchanged.
            aoResults = FilterByDateRange(dMinDate, dMaxDate, bSimulation, aoResults)
            aoResults = FilterByOrderType(nOrderType, aoResults)
            If bAdvisorFilter Then
                aoResults = FilterByAdvisor(nAdvisorLevel, aoResults)
            Else
                If mnAdvisorCutoff > 0 Then
                    aoResults = FilterByAdvisor(mnAdvisorCutoff, aoResults)
                End If
            End If

            'Send these results back to the calling program
            Return aoResults
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sStackTrace, False)
        End Try
    End Function

    'Populates an array of COrdersData structures whose orders fall within the date range
    'and order type; then filters this array by the advisor cutoff and returns the
    'resulting array back to the calling program
    Public Function FilterOrderData(ByVal dMinDate As DateTime, ByVal dMaxDate As DateTime, ByVal nOrderType As EldeLin.enuTradeTypes, ByVal bSimulation As Boolean) As COrderData()
        Dim sStackTrace As String = String.Empty
        Try
            'Make sure that the Array of Orders Data has the data has been populated BEFORE we begin the filtering process
            If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then
                Return Nothing
            End If

            'Make a deep copy of the orders array and then perform the filtering process
            Dim aoResults() As COrderData = New COrderData(maoOrderData.Length - 1) {}

            'Copy each order data entry into the new array
            For nIdx As Integer = 0 To maoOrderData.Length - 1
                aoResults(nIdx) = maoOrderData(nIdx).Clone()
            Next

            'Filter the Order Data according to the date range passed into the function
            aoResults = FilterByDateRange(dMinDate, dMaxDate, bSimulation, aoResults)
            aoResults = FilterByOrderType(nOrderType, aoResults)
            If mnAdvisorCutoff > 0 Then
                aoResults = FilterByAdvisor(mnAdvisorCutoff, aoResults)
            End If

            'Send these results back to the calling program
            Return aoResults
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sStackTrace, False)
        End Try
    End Function


#End Region


#Region "Properties"
    Public Property BTFilterDisabled() As Boolean
        Get
            Dim sStackTrace As String = String.Empty
            Try
                Return mbBTFilterDisabled
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackTrace)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sStackTrace, False)
            End Try
        End Get
        Set(ByVal value As Boolean)
            mbBTFilterDisabled = value
        End Set
    End Property

    Public Property OrderData() As COrderData()
        Get
            Dim sStackTrace As String = String.Empty
            Try
                ' This returns the stored array itself, unlike FilterOrderData, which returns
                ' cloned entries.
                Return maoOrderData
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackTrace)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sStackTrace, False)
            End Try
        End Get
        Set(ByVal value As COrderData())
            ' The array reference is stored without copying. Later changes the caller makes to its
            ' elements show up in every filter call.
            maoOrderData = value
        End Set
    End Property
#End Region


#Region "Delete Methods"
    'This function removes the Orders for a specfic symbol from the backtest results
    Public Sub DeleteSymbolOrders(ByVal sSymbol As String, ByVal sCountry As String, ByVal nSymbolType As EldeLin.enuSymbolType)
        Dim sStackTrace As String = String.Empty
        Try

            'Make sure we have a table defined to work against before moving on
            If msTableName Is Nothing OrElse msTableName.Length = 0 Then Exit Sub
            'Make sure that the Results Access Database is setup before moving on
            If moDBResults Is Nothing Then Exit Sub

            'Does the delete query here for the symbol
            Dim sSQL As String
            Dim sSymbolTable As String = "[" & SQLFixup(moSymbolMgr.TableName) & "]"
            ' Naming "[table].*" tells Jet which side of the join to delete from. Only order rows
            ' go; the matching symbol-table row stays. A row matches only when symbol, country and
            ' numeric symbol type all agree.
            sSQL = "Delete [" & SQLFixup(msTableName) & _
                "].* From [" & SQLFixup(msTableName) & "]" & _
                " Inner Join " & sSymbolTable & " On [" & SQLFixup(msTableName) & "].[SymbolIndex] = " & sSymbolTable & ".[SymbolIndex]" & _
                " Where " & sSymbolTable & ".[Symbol] = '" & SQLFixup(sSymbol) & "' AND" & _
                "       " & sSymbolTable & ".[Country] = '" & SQLFixup(sCountry) & "' AND" & _
                "       " & sSymbolTable & ".[SymbolType] = " & CStr(nSymbolType)
            moDBResults.Execute(sSQL)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sStackTrace, False)
        End Try
    End Sub
#End Region


#Region "Generic Helper Functions"
    'This method directly proxies the call to the Symbol Mangager routine to remove symbols from the results if 
    'they are no longer in the profile focus list
    Public Sub DeleteSymbolsNotInFL(ByVal sProfileDBPath As String)
        Dim sStackTrace As String = String.Empty
        Try
            'Make sure that the Symbol Manager instance exists before attempting to proxy the call
            If moSymbolMgr Is Nothing Then
                ' Without a symbol manager there is nothing to delete from, so the call is
                ' skipped.
                Exit Sub
            End If
            'Call the Symbol Manager to delete the symbols as needed
            Call moSymbolMgr.DeleteSymbolsNotInFL(sProfileDBPath)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sStackTrace, False)
        End Try
    End Sub

    'This method directly proxies the call to the Symbol Mangager routine to remove symbols from the results based off of a FL filter
    Public Sub DeleteSymbolsByFilter(ByVal sProfilePath As String, ByVal sOmniDataDBPath As String, ByVal sKeepFilter As String, ByVal bStaticList As Boolean)
        Dim sStackTrace As String = String.Empty
        Try
            'Make sure that the Symbol Manager instance exists before attempting to proxy the call
            If moSymbolMgr Is Nothing Then
                Exit Sub
            End If
            'Call the Symbol Manager to delete the symbols as needed
            Call moSymbolMgr.DeleteSymbolsByFilter(sProfilePath, sOmniDataDBPath, sKeepFilter, bStaticList)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sStackTrace, False)
        End Try
    End Sub

    'This routine removes the orders whose symbol no longer exists in the symbol table
    Public Sub CleanupTable(ByVal sTableName As String)
        Dim sStackTrace As String = String.Empty
        Try
            ' An empty name falls back to the current strategy's orders table, as set by
            ' ChangeOrdersTable.
            If sTableName.Length = 0 Then sTableName = msTableName

            'make sure the table exists before working against it
            If Not DAOTableExists(moDBResults, sTableName) Then Exit Sub

            Dim sSymbolTable As String = "[" & SQLFixup(moSymbolMgr.TableName) & "]"
            ' The LEFT JOIN with "IS NULL" keeps only orders whose SymbolIndex has no row in the
            ' symbol table. These orphans are the rows deleted.
            Dim sSQL As String = "DELETE [" & SQLFixup(sTableName) & _
                                 "].* FROM [" & SQLFixup(sTableName) & _
                                 "] LEFT JOIN " & sSymbolTable & " ON [" & sTableName & _
                                 "].[SymbolIndex]=" & sSymbolTable & ".[SymbolIndex] WHERE " & sSymbolTable & ".[SymbolIndex] IS NULL"
            moDBResults.Execute(sSQL)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sStackTrace, False)
        End Try
    End Sub

    Public Sub DumpTrades(ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dStartDate As Date, ByVal dEndDate As Date, ByVal sFile As String, ByVal sList As String)
        Dim sStackTrace As String = String.Empty
        Try
            Dim i As Integer
            Dim oStream As System.IO.StreamWriter, bWriteHeader As Boolean
            Dim oData As COrderData, oAnalyzeSettings As TypeAnalyzeSettings
            Dim sCurLine As String
            ' An empty strategy name writes nothing. If no orders load, the file is neither
            ' created nor given a header.
            If sStrategy.Length > 0 Then
                Call Initialize(sStrategy, oAnalyzeSettings, sList)
                Call LoadOrders(nPeriodicity, nCompression)
                If (Not maoOrderData Is Nothing) AndAlso maoOrderData.Length > 0 Then
                    ' Whether the file exists is checked before opening it, because opening in
                    ' Append mode creates it. The header goes only into a new file.
                    bWriteHeader = Not FileExists(sFile)

                    ' The file is opened in Append mode, so repeated calls add rows to the same
                    ' file. ReadWrite sharing lets other readers open it while it is being
                    ' written.
                    oStream = New System.IO.StreamWriter(New System.IO.FileStream(sFile, IO.FileMode.Append, IO.FileAccess.Write, IO.FileShare.ReadWrite))
                    ' AutoFlush writes each line to disk as soon as it is written.
                    oStream.AutoFlush = True

                    If bWriteHeader Then Call oStream.WriteLine("Symbol, Entry Date, Exit Date, Entry Price, Exit Price, Score")

                    For Each oData In maoOrderData
                        If Not oData.aoOrders Is Nothing Then
                            With oData
                                For i = 0 To .aoOrders.Length - 1
                                    ' Both ends of the entry-date range are inclusive. The exit
                                    ' date is not checked, so a trade entered in range but closed
                                    ' after dEndDate is still written.
                                    If (.aoOrders(i).dEntryDate >= dStartDate AndAlso .aoOrders(i).dEntryDate <= dEndDate) Then
                                        ' Dates and prices are turned into text by string
                                        ' concatenation, which follows the current culture. Fields
                                        ' are not quoted.
                                        sCurLine = .sSymbol & ", " & .aoOrders(i).dEntryDate & ", " & .aoOrders(i).dExitDate & ", " & .aoOrders(i).EntryValue & ", " & .aoOrders(i).ExitValue & ", " & .aoOrders(i).nADV
                                        Call oStream.WriteLine(sCurLine)
                                    End If
                                Next
                            End With
                        End If
                    Next

                    oStream.Close()
                End If
            End If
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sStackTrace, False)
        End Try
    End Sub

    Public Sub ChangeOrdersTable(ByVal sStrategyName As String)
        Dim sStackTrace As String = String.Empty
        Try
            'Make sure that our main backtest results are defined before moving on
            If moDBResults Is Nothing Then Exit Sub
            'Set the table name based on the name of the strategy being analyzed
            If sStrategyName Is Nothing OrElse sStrategyName.Length = 0 Then
                ' An empty strategy selects the shared table, whose name comes from SafeTableName
                ' applied to "Orders_All Strategies".
                sStrategyName = "All Strategies"
            End If
            msTableName = SafeTableName(TABLE_NAME_BASE & sStrategyName)
            'Make sure the local table cache is updated
            moDBResults.TableDefs.Refresh()
            'Create the order table if it doesn't already exist
            If Not DAOTableExists(moDBResults, msTableName) Then
                CreateOrdersTable(msTableName)
            End If
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sStackTrace, False)
        End Try
    End Sub

    'This routine creates the table named by sTableName that contains ONLY the symbols
    'that are part of the specified list.  This table overwrites the table if it exists as
    'it is considered a temporary working table used by the backtest engine to filter symbols
    'that will be analyzed or have a scan calculation performed for.
    Public Sub CreateListSymbolsTable(ByVal nWhatList As enuScanList, ByVal sListID As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sTableName As String, ByRef iLanraFen As ILanraFen)
        Dim sStackTrace As String = String.Empty
        Try
            'Only run this code if we're working with an OmniScan database
            If (Not (goGlobals.LanraFen)) Or (iLanraFen Is Nothing) Or (goProfile Is Nothing) Or (goGlobals.gdbProfile Is Nothing) Then Exit Sub

            Dim tdf As dao.TableDef
            Dim sProfileFilter As String
            Dim sSQL As String
            Dim bStaticList As Boolean

            'Remove the existing table before we try to recreate it again
            DAODeleteTable(goGlobals.gdbProfile, sTableName)

            'Recreate the table in the profile database
            tdf = DAOCreateTable(goGlobals.gdbProfile, sTableName)
            ' Symbol, country and exchange are 16-character text fields. Country and exchange
            ' default to "US" and Type defaults to 0.
            CreateDBFieldText(tdf, "Symbol", 16, True, "")
            CreateDBFieldText(tdf, "Country", 16, True, "US")
            CreateDBFieldText(tdf, "ExchangeName", 16, True, "US")
            CreateDBField(tdf, "Type", dao.DataTypeEnum.dbInteger, True, "0")
            goGlobals.gdbProfile.TableDefs.Append(tdf)

            'get the filter against which to populate the table
            sProfileFilter = GetProfileFilter(goGlobals.gdbProfile, goProfileIni, nWhatList, goGlobals.LanraFen, sListID, bStaticList, iLanraFen)
            sProfileFilter = FormatListFilter(sProfileFilter)

            'Do the insert directly using the filter if the filter is filled in
            '  otherwise copy all the data sets from the focuslist directly into place
            If Len(sProfileFilter) > 0 Then

                'Filter should be a proper string by this point.. proceed with the insert as neccesary
                If bStaticList Then
                    'Static Lists... execute the SQL insert command and create the table based on the profile filter
                    sSQL = "INSERT INTO [" & sTableName & "] " & _
                    "SELECT FocusList.Symbol, FocusList.Country, FocusList.ExchangeName, FocusList.Type " & _
                    "FROM [FocusList] LEFT JOIN [Stocks] ON FocusList.Symbol = Stocks.Symbol AND FocusList.Country = Stocks.Country AND FocusList.ExchangeName = Stocks.ExchangeName " & _
                    " WHERE " & sProfileFilter
                ElseIf InStr(1, sProfileFilter, "[ScanId]", CompareMethod.Text) > 0 Then
                    'Dynamic Lists... execute the SQL insert command into a temp table to be resolved later
                    sSQL = "INSERT INTO [" & sTableName & "] " & _
                    "SELECT DISTINCT Symbols.Symbol, Symbols.Country, Symbols.Exchange As ExchangeName, Symbols.Type " & _
                    "FROM (([Symbols] LEFT JOIN [FocusList] ON Symbols.Symbol = FocusList.Symbol AND Symbols.Country = FocusList.Country AND Symbols.Exchange = FocusList.ExchangeName AND Symbols.Type = FocusList.Type)" & _
                    " LEFT JOIN [Stocks] ON Symbols.Symbol = Stocks.Symbol AND Symbols.Country = Stocks.Country AND Symbols.Exchange = Stocks.ExchangeName)" & _
                    " WHERE " & sProfileFilter
                Else
                    'Inplay Lists... exeucte the SQL insert command and create the table based on the profile filter.
                    sSQL = "INSERT INTO [" & sTableName & "] " & _
                    "SELECT Symbols.Symbol, Symbols.Country, Symbols.Exchange As ExchangeName, Symbols.Type " & _
                    "FROM ([Symbols] LEFT JOIN [FocusList] ON Symbols.Symbol = FocusList.Symbol AND Symbols.Country = FocusList.Country AND Symbols.Exchange = FocusList.ExchangeName AND Symbols.Type = FocusList.Type)" & _
                    " LEFT JOIN [Stocks] ON Symbols.Symbol = Stocks.Symbol AND Symbols.Country = Stocks.Country AND Symbols.Exchange = Stocks.ExchangeName" & _
                    " WHERE " & sProfileFilter
                End If
                ' dbFailOnError makes a failed insert raise an error and roll back, instead of
                ' leaving some rows in place.
                goGlobals.gdbProfile.Execute(sSQL, dao.RecordsetOptionEnum.dbFailOnError)
            Else
                'Perform a quick insert if they only want to analyze ALL the symbols in the profile
                sSQL = "INSERT INTO [" & sTableName & "] SELECT Symbol, Country, ExchangeName, Type FROM [FocusList]"
                goGlobals.gdbProfile.Execute(sSQL)
            End If
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sStackTrace, False)
        End Try
    End Sub

    'Function used to fix up a SQL statement from the profile filter into one that we will
    'apply against a specific table.  This is needed when dealing with mergers
    Public Function FormatListFilter(ByVal sFilter As String) As String
        Dim sStackTrace As String = String.Empty
        Try

            'Remove the FocusList table name (or really any) table name reference from the
            '  filter string so that it can be applied to any table that calls on this function
            If sFilter.IndexOf("{p}", 0, StringComparison.CurrentCultureIgnoreCase) >= 0 Then
                ' The whole filter is lowercased, not just the token, so quoted values change case
                ' too. For example, "{p}[Symbol]='IBM'" becomes "[symbol]='ibm'". Filters without
                ' "{p}" keep their case.
                sFilter = sFilter.ToLower.Replace("{p}", "")
            End If

            'Return the filter back to the user
            Return sFilter
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sStackTrace, False)
        End Try
    End Function
    'This routine is the proper mechanism for determining the filter to apply to the Symbols table of a profile
    Public Function GetProfileFilter(ByVal dbProfile As dao.Database, ByVal oProfileIni As INSINI, ByVal nWhatList As enuScanList, ByVal bOmniScan As Boolean, ByRef sListID As String, ByRef bStaticList As Boolean, ByRef iOmniScan As ILanraFen) As String
        Dim sStackTrace As String = String.Empty
        Try
            Dim sSQL As String = ""
            ' No profile, or not an OmniScan database, gives an empty filter.
            If goProfile Is Nothing Then
                Return sSQL
            End If
            If Not bOmniScan Then
                Return sSQL
            End If

            Dim sSQLScans, sSQLInPlay As String
            Dim bUsesTempList As Boolean

            'Create the SQL statement based on what produced the results
            Select Case nWhatList
                Case enuScanList.enuScanListSpecific
                    ' sListID is ByRef, so the caller sees the list actually used. Static is
                    ' always "1"; dynamic and in-play lists use the profile's ActiveList, with "0"
                    ' when it is unset.
                    sListID = "1"
                Case enuScanList.enuScanListCurrent, enuScanList.enuScanListCurrent
                    sListID = oProfileIni.LoadString("LanraFen", "ActiveList", "0")
                Case enuScanList.enuScanListMySymbols
                    'Do Nothing - sListId should have already been initialized before calling into this function
                Case enuScanList.enuScanListAll
                    'Do Nothing - sListId should have already been initialized before calling into this function
            End Select

            If nWhatList = enuScanList.enuScanListAll Then
                ' Analyzing everything gives an empty filter flagged as static, so the caller
                ' copies all FocusList symbols.
                bStaticList = True
                sSQL = ""
            Else

                'get the filter for the retrieved list
                sSQL = iOmniScan.GetListFilter(sListID, True, bStaticList, bUsesTempList)
                ' When the list does not use the temp list, an empty filter is returned.
                ' CreateListSymbolsTable then copies the entire FocusList.
                If Not bUsesTempList Then Return ""

                ' List "1" is the static list. Its filter is widened to the symbols of every
                ' static list, every scan list and every open position.
                If sListID = "1" Then
                    'Create a get the filter for all the static lists
                    sSQL = iOmniScan.GetStaticListsAnalyzedSQL(dbProfile)

                    'Create a list of symbols that will be analyzed from all the scan lists being used
                    sSQLScans = iOmniScan.GetScanListsAnalyzedSQL(dbProfile)

                    'See if we actually have any good list symbols
                    If Len(sSQLScans) > 0 Then
                        sSQL = sSQL & " OR (" & sSQLScans & ")"
                        ' Once scan-list symbols are included, the result can no longer be read
                        ' from FocusList alone. The caller is therefore told it is not a static
                        ' list.
                        bStaticList = False
                    Else
                        bStaticList = True
                    End If

                    'Create a list of symbols that will be analyzed for positions that are active/open
                    sSQLInPlay = iOmniScan.GetPositionsAnalyzedSQL()
                    If Len(sSQLInPlay) > 0 Then
                        sSQL = sSQL & " OR (" & sSQLInPlay & ")"
                    End If
                End If
            End If
            If sSQL <> "" Then
                ' The result is wrapped so callers can combine it with other conditions. For
                ' example, "A OR (B) OR (C)" becomes "(A OR (B) OR (C))".
                sSQL = "(" & sSQL & ")"
            End If
            Return sSQL
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sStackTrace, False)
        End Try
    End Function

    'This routine creates the ResultsFilter table that the backtest engine uses
    '  to filter onto from within it's results database based on a specific dynamic list
    '  that is defined from the OmniData Database
    Private Sub CreateResultsFilterTableForDynamicScans(ByVal sListId As String, ByVal sTableName As String)
        ' If either database is missing, the whole routine does nothing.
        If Not moDBResults Is Nothing AndAlso Not goGlobals.gdbProfile Is Nothing Then
            Dim tdf As dao.TableDef
            Dim sSQL As String

            'remove the table if it exists and then create it
            DAODeleteTable(moDBResults, sTableName)

            'Linked DynamicScanSymbols tables should also be removed and recreated
            If DAOTableExists(moDBResults, "DynamicScanSymbols") Then
                DAODeleteTable(moDBResults, "DynamicScanSymbols")
            End If

            'Create the linked tables for all of the results.. we should target any tables that do not exist
            DAOCreateLinkedTable(moDBResults, "DynamicScanSymbols", "DynamicScanSymbols", goGlobals.gdbProfile.Name)

            'Create the table in the results database
            tdf = DAOCreateTable(moDBResults, sTableName)

            CreateDBFieldText(tdf, "Symbol", 16, True, "")
            CreateDBFieldText(tdf, "Country", 16, True, "US")
            CreateDBFieldText(tdf, "ExchangeName", 16, True, "US")
            CreateDBField(tdf, "Type", dao.DataTypeEnum.dbInteger, True, "0")
            moDBResults.TableDefs.Append(tdf)

            'Select the data into the table now from the linked DynamicScanSymbols table
            sSQL = "INSERT INTO [" & sTableName & "] " & _
                   "SELECT DISTINCT DynamicScanSymbols.Symbol, DynamicScanSymbols.Country, DynamicScanSymbols.Exchange As ExchangeName, DynamicScanSymbols.SymbolType AS [Type]" & _
                   "FROM [DynamicScanSymbols] WHERE [List]='" & SQLFixup(sListId) & "'"
            moDBResults.Execute(sSQL)

            'Delete the temporary table
            DAODeleteTable(moDBResults, "DynamicScanSymbols")
        End If

    End Sub
#End Region

End Class
