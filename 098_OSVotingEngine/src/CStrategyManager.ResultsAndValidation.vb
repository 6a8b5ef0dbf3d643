Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Runtime.InteropServices
Imports EldeLin
Imports OSUtility
Imports OSVotingEngine.modRunAnalyzeMain

Imports OSDataStoreAPI
Imports MiviVio

Partial Public Class CStrategyManager
    Inherits CStrategyBlockBase
    Implements IStrategyManager

    Public Sub CleanupResultsDatabase(ByVal sProfileName As String, _
                                      ByVal sProfileDBPath As String, _
                                      ByVal sOmniDataDBPath As String, _
                                      ByVal sKeepFilter As String, _
                                      ByVal bStaticList As Boolean)
        Dim nativeErrorInfo As String = String.Empty

        Try

            'Cleanup regular database
            CleanupResultsDatabaseInternal(sProfileName, sProfileDBPath, sOmniDataDBPath, sKeepFilter, bStaticList, moResultsMgr, goDBResults)

            'Cleanup the DSS database
            If goProfile.ProcessDSS Then
                ' The DSS database is cleaned only when the profile processes DSS, using the DSS
                ' results manager and database in place of the regular pair.
                CleanupResultsDatabaseInternal(sProfileName, sProfileDBPath, sOmniDataDBPath, sKeepFilter, bStaticList, moResultsMgrDSS, goDBResultsDSS)
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), nativeErrorInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & nativeErrorInfo, False)

        End Try
    End Sub

    Private Sub CleanupResultsDatabaseInternal(ByVal sProfileName As String, _
                                            ByVal sProfileDBPath As String, _
                                            ByVal sOmniDataDBPath As String, _
                                            ByVal sKeepFilter As String, _
                                            ByVal bStaticList As Boolean, _
                                            ByVal oResultsMgr As CResultsMgr, _
                                            ByVal oDBResults As dao.Database)
        Dim oStrategy As CStrategyMain
        Dim oOrdersMgr As COrders

        ' With no results database open nothing is cleaned and no error is raised.
        If Not oDBResults Is Nothing Then
            oOrdersMgr = New COrders(oDBResults)
            oOrdersMgr.Initialize("", Nothing, String.Empty)
            Try
                'Delete all results and orders for symbols no longer in the symbol list
                If sKeepFilter.Length = 0 Then
                    oOrdersMgr.DeleteSymbolsNotInFL(sProfileDBPath)
                Else
                    oOrdersMgr.DeleteSymbolsByFilter(sProfileDBPath, sOmniDataDBPath, sKeepFilter, bStaticList)
                End If

                'Now compact the database
                oOrdersMgr.CleanupTable("")

                'Now make sure all results and orders for the strategies are set.
                'In case multiple were added while the expert was attached.
                For Each oStrategy In mcolStrategies.Values
                    ' One orders manager is reused: the manager's own table is cleaned first, then
                    ' it is switched to each strategy's table in turn.
                    oOrdersMgr.ChangeOrdersTable(oStrategy.UniqueID)
                    oOrdersMgr.CleanupTable("")

                    If sKeepFilter.Length = 0 Then
                        oStrategy.DeleteResultsNotInFL(sProfileDBPath)
                    Else
                        oStrategy.DeleteResultsByFilter(sProfileDBPath, sOmniDataDBPath, sKeepFilter, bStaticList)
                    End If
                Next 'Strategy

                If Not oResultsMgr Is Nothing Then
                    'now cleanup the results
                    If sKeepFilter.Length = 0 Then
                        oResultsMgr.DeleteResultsNotInFL(sProfileDBPath, "")
                    Else
                        oResultsMgr.DeleteResultsByFilter(sProfileDBPath, sOmniDataDBPath, "", sKeepFilter, bStaticList)
                    End If

                End If

                'Cleanup the PA results
                oOrdersMgr.CleanupTable("PatternAnalysis")

                'Cleanup the PA results
                oOrdersMgr.CleanupTable("PatternResults")
            Finally
                'Release database
                oOrdersMgr.Dispose()

            End Try
        End If
    End Sub

    Public Overrides Sub ReleaseResultsDatabase()
        Dim nativeErrorInfo As String = String.Empty
        Try
            Dim oStrategy As CStrategyMain

            'First release all results and orders from strategies and upperstrategies
            For Each oStrategy In mcolStrategies.Values
                ' Strategies release their results first, then this manager's own results
                ' managers.
                oStrategy.ReleaseResultsDatabase()
            Next

            'Now release results for this strategymanager.
            If Not moResultsMgr Is Nothing Then
                moResultsMgr.Dispose()
            End If

            'release results for this strategymanager DSS.
            If Not moResultsMgrDSS Is Nothing Then
                moResultsMgrDSS.Dispose()
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), nativeErrorInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & nativeErrorInfo, False)
        End Try
    End Sub

    Public Overrides Sub AcquireResultsDatabase(ByVal sResultsDB As String)
        Dim nativeErrorInfo As String = String.Empty
        Try
            Dim oStrategy As CStrategyMain

            'First acquire all results and orders from strategies and upperstrategies
            For Each oStrategy In mcolStrategies.Values
                ' Strategies acquire first, then this manager's results managers are initialized
                ' with its own unique ID against the shared databases.
                oStrategy.AcquireResultsDatabase(sResultsDB)
            Next

            'Use passedUniqueID as strategyManager's uniqueID for getting results from sResultsDB
            If Not moResultsMgr Is Nothing Then
                moResultsMgr.Initialize(sResultsDB, msUniqueID, goDBResults)
            End If

            If Not moResultsMgrDSS Is Nothing Then
                moResultsMgrDSS.Initialize(sResultsDB, msUniqueID, goDBResultsDSS)
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), nativeErrorInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & nativeErrorInfo, False)
        End Try
    End Sub

    Public Sub DeleteSymbolOrders(ByVal sProfileName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal bRegular As Boolean, ByVal bDSS As Boolean) Implements IStrategyManager.DeleteSymbolOrders
        Dim nativeErrorInfo As String = String.Empty

        Try
            'Cleanup regular database
            If bRegular Then
                DeleteSymbolOrdersInternal(sProfileName, sSymbol, sCountry, nSymbolType, goDBResults)
            End If

            'Cleanup the DSS database
            If bDSS AndAlso Not goDBResultsDSS Is Nothing Then
                DeleteSymbolOrdersInternal(sProfileName, sSymbol, sCountry, nSymbolType, goDBResultsDSS)
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), nativeErrorInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & nativeErrorInfo, False)

        End Try
    End Sub

    Private Sub DeleteSymbolOrdersInternal(ByVal sProfileName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal oDBResults As dao.Database)
        Dim oStrategy As CStrategyMain

        'Delete the orders.  This must be done from this central spot cause the OMME adds new files while being
        'started and this is the most efficient way to do this.
        Dim oOrdersMgr As COrders

        oOrdersMgr = New COrders(oDBResults)
        Try
            oOrdersMgr.Initialize("", Nothing, String.Empty)

            'Delete the global orders for the strategy manager
            oOrdersMgr.DeleteSymbolOrders(sSymbol, sCountry, nSymbolType)

            'Delete the global orders of the substrategies
            For Each oStrategy In mcolStrategies.Values
                oOrdersMgr.ChangeOrdersTable(oStrategy.UniqueID)
                oOrdersMgr.DeleteSymbolOrders(sSymbol, sCountry, nSymbolType)
            Next
        Finally
            oOrdersMgr.Dispose()

        End Try
    End Sub

    Public Sub DeleteStrategyOrders(ByVal sProfileName As String, ByVal sStrategyName As String)
        Dim nativeErrorInfo As String = String.Empty

        Try

            'Cleanup regular database
            DeleteStrategyOrdersInternal(sProfileName, sStrategyName, goDBResults)

            'Cleanup the DSS database
            If goProfile.ProcessDSS Then
                DeleteStrategyOrdersInternal(sProfileName, sStrategyName, goDBResultsDSS)
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), nativeErrorInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & nativeErrorInfo, False)

        End Try
    End Sub

    Private Sub DeleteStrategyOrdersInternal(ByVal sProfileName As String, ByVal sStrategyName As String, ByVal oDBResults As dao.Database)
        Dim oOrdersMgr As COrders

        oOrdersMgr = New COrders(oDBResults)
        Try
            ' Initializing with the strategy name selects that strategy's orders, so
            ' DeleteAllOrders affects only those.
            oOrdersMgr.Initialize(sStrategyName, Nothing, String.Empty)
            oOrdersMgr.DeleteAllOrders()
        Finally
            oOrdersMgr.Dispose()

        End Try
    End Sub

    'Return the list of all HSM strategy names
    Public Function GetStrategyNames(ByRef asStrategyNames() As String) As Integer Implements IStrategyManager.GetStrategyNames
        Dim lStrategyCount As Integer
        Dim nativeErrorInfo As String = String.Empty
        Dim oStrategy As CStrategyMain
        Dim nIndex As Integer

        Try
            ' With no strategies this gives an empty array and the function returns 0.
            ReDim asStrategyNames(mcolStrategies.Count - 1)
            For Each oStrategy In mcolStrategies.Values
                asStrategyNames(nIndex) = oStrategy.UniqueID
                nIndex += 1
            Next
            lStrategyCount = nIndex

            'Return the count
            GetStrategyNames = lStrategyCount

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), nativeErrorInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & nativeErrorInfo, False)

        End Try
    End Function

    'The best Strategy for this strategy manager
    Public Property BestStrategy() As String Implements IStrategyManager.BestStrategy
        Get
            Dim nativeErrorInfo As String = String.Empty
            Try

                BestStrategy = goProfileIni.LoadData("General", "BestStrategy", "")
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), nativeErrorInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & nativeErrorInfo, False)

            End Try
        End Get
        Set(ByVal sValue As String)
            ' Reading BestStrategy reloads the profile ini. Setting the same value saves nothing
            ' and raises no event.
            If BestStrategy <> sValue Then
                goProfileIni.SaveData("General", "BestStrategy", sValue)
                RaiseEvent BestStrategyChanged()
            End If
        End Set
    End Property

    'Validate the required system objects exist in all strategies or strategyRfs
    'Validate the required system objects exist in Strategies only.
    Public Function ValidateStrategySystems(ByVal sStrategyPath As String, ByVal sStrategyPassWord As String) As Boolean
        Dim nativeErrorInfo As String = String.Empty
        Try

            ' Not silent, with no open database or connection, so the strategies file is opened
            ' from sStrategyPath.
            ValidateStrategySystems = ValidateStrategySystems(sStrategyPath, sStrategyPassWord, False, Nothing, Nothing)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), nativeErrorInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & nativeErrorInfo, False)

        End Try
    End Function

    Public Function ValidateStrategySystems(ByVal sStrategyPath As String, ByVal sStrategyPassWord As String, ByVal bSilent As Boolean) As Boolean
        Dim nativeErrorInfo As String = String.Empty
        Try

            ValidateStrategySystems = ValidateStrategySystems(sStrategyPath, sStrategyPassWord, bSilent, Nothing, Nothing)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), nativeErrorInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & nativeErrorInfo, False)

        End Try
    End Function

    'Validate the required system objects exist in Strategies only.
    Public Function ValidateStrategySystems(ByVal sStrategyPath As String, ByVal sStrategyPassWord As String, ByVal bSilent As Boolean, ByVal oDB As dao.Database, ByVal oADOConn As OleDb.OleDbConnection) As Boolean
        Dim nativeErrorInfo As String = String.Empty
        Dim colStrategies As SortedList
        Dim oConnection As CADOConnection
        Dim oStrategy As CStrategyBlockBase
        Dim sUniqueID As String
        Dim sStrategiesDB As String
        Dim bFlag As Boolean
        Dim bAllGood As Boolean
        Dim sSysNames As String

        Try
            Dim oVotingTree As New CVotingTree

            colStrategies = New SortedList

            bFlag = True
            bAllGood = True
            ' Marks that a validation ran, so GetBadSystemNames returns the collected list rather
            ' than "".
            mbValidateStrategySystemsCalled = True

            ' Without an open DAO database the voting tree is read from the file at sStrategyPath;
            ' otherwise from the open database's file.
            If oDB Is Nothing Then
                sStrategiesDB = sStrategyPath
            Else
                sStrategiesDB = oDB.Name
            End If

            Dim oTree As New CVotingTree
            oTree.Load(sStrategiesDB, "_VotingTree", sStrategyPassWord, oDB)

            'Build the list of strategies
            colStrategies = oTree.GetStrategies()

            'Initialize the connection
            If oADOConn Is Nothing Then
                'Initialize the connection
                oConnection = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sStrategyPath, sStrategyPassWord)
            Else
                oConnection = New CADOConnection(oADOConn)
            End If

            ' A passed connection may already be open, so it is opened only when closed.
            If oConnection.State = ConnectionState.Closed Then
                oConnection.Open()
            End If

            For Each oStrategy In colStrategies.Values
                sUniqueID = oStrategy.UniqueID()
                ' ValidateStrategy resets msBadSystemNames on each call, so its text must be
                ' copied into sSysNames before the next block is checked.
                bFlag = ValidateStrategy(sUniqueID, oConnection, bSilent)

                ' And rather than an early exit, so every block is validated and every missing
                ' system is collected and logged.
                bAllGood = bAllGood And bFlag
                If Not bFlag Then
                    sSysNames = sSysNames + msBadSystemNames
                End If

            Next

            If Not bAllGood Then
                ' Any failed block stamps the strategy manager settings date with the current
                ' time.
                StrategyManagerSettingsDate = Now
            End If

            ' Replaces the last block's text with the combined list; when all blocks pass,
            ' sSysNames was never assigned and the list is empty.
            msBadSystemNames = sSysNames

            'Cleanup
            oConnection.Close()
            oConnection.Dispose()
            oConnection = Nothing

            colStrategies.Clear()
            colStrategies = Nothing

            'Report to User
            ValidateStrategySystems = bAllGood


        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), nativeErrorInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & nativeErrorInfo, False)

        Finally
            If Not oConnection Is Nothing Then
                oConnection.Close()
                oConnection.Dispose()
                oConnection = Nothing
            End If
        End Try
    End Function

    Public Function GetBadSystemNames() As String
        Dim nativeErrorInfo As String = String.Empty
        Try

            'List of all systems that failed during a Validation process.
            If mbValidateStrategySystemsCalled Then
                ' One line per failing block, as "block: Name1, Name2" followed by CrLf.
                GetBadSystemNames = msBadSystemNames
            Else
                GetBadSystemNames = ""
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), nativeErrorInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & nativeErrorInfo, False)

        End Try
    End Function

    'Get all the profile file paths.
    Private Function GetAllProfileFilePaths(ByRef asPaths() As String) As Integer
        Dim lCount As Integer
        Dim sFile As String

        'Initialize the first file
        sFile = Dir(UserAppPath & "\PROFILES\*.otp", vbNormal)

        ' asPaths is left untouched when no profile file is found, and 0 is returned.
        lCount = 0
        Do While Len(sFile) > 0
            'Add to the list
            ReDim Preserve asPaths(lCount)
            asPaths(lCount) = UserAppPath & "\PROFILES\" & sFile

            'Next
            lCount += 1
            ' Dir with no arguments continues the last pattern; a Dir call with a pattern in
            ' between would restart the listing.
            sFile = Dir()
        Loop

        'Return the count
        GetAllProfileFilePaths = lCount
    End Function

    Private Function ValidateStrategy(ByVal sUniqueID As String, ByVal oConnection As CADOConnection, Optional ByVal bSilent As Boolean = False) As Boolean
        Dim bOK As Boolean
        Dim oReader As System.Data.Common.DbDataReader
        Dim sSQL As String
        Dim sSystem As String
        Dim sName As String

        Try


            'Start by Initializing the error message
            msBadSystemNames = ""

            'First assume that everything will be ok
            bOK = True

            'First make sure the table exists, if not don't Validate (Bug 12063)
            If Not oConnection.TableExists(sUniqueID & "_Systems") Then
                ' A block without a Systems table has nothing to check and counts as valid.
                Return True
            End If

            'Build the SQL
            sSQL = "SELECT [Name], System, Enabled" & _
                    " FROM [" & sUniqueID.Replace("]", "]]") & "_Systems] ORDER BY Name ASC"

            'Load the results
            oReader = oConnection.GetDataReaderEx(sSQL)

            'Now report initialized result for each row from the object table.
            While oReader.Read
                'Get the values for this row
                sName = oReader.GetString(0)
                sSystem = oReader.GetString(1)

                ' Only enabled rows count. The lookup uses the System column, but the report shows
                ' the Name column.
                If Not gcolAllSystems.ContainsKey(sSystem) AndAlso oReader.GetBoolean(2) Then
                    'Keep going but make sure the return value is false(Bug 8973)
                    bOK = False

                    ' The data source names the strategy file in the log line.
                    Dim sDataSource As String = oConnection.Connection.DataSource.ToString()

                    'Add the system name to the string.
                    msBadSystemNames = msBadSystemNames & sName & ", "
                    Log("[Info] System Missing: " & sName & " is enabled in block(" & sUniqueID & ") of Strategy(" & sDataSource & ") can not be located.")
                End If
            End While

            If Not bOK Then
                ' Drops the trailing ", ", then prefixes the block: "SysA, SysB, " becomes
                ' "Block1: SysA, SysB" plus CrLf.
                msBadSystemNames = Left(msBadSystemNames, msBadSystemNames.Length - 2)
                msBadSystemNames = sUniqueID & ": " & msBadSystemNames & vbCrLf
            End If

            'Cleanup
            oReader.Close()
            oReader = Nothing

            ValidateStrategy = bOK

            Exit Function
        Catch ex As Exception
            Log("ValidateStrategy failure: sUniqueID = " & sUniqueID & "  Message: " & ex.Message)
            Throw ex
        Finally
            If Not oReader Is Nothing Then
                oReader.Close()
                oReader = Nothing
            End If
        End Try
    End Function

    'Get all the strategy file paths.
    Private Function GetAllStrategyFilePaths(ByRef asPaths() As String) As Integer
        Dim lCount As Integer
        Dim sFile As String
        Dim nLenCount As Integer
        Dim iOrderedCount As Integer
        Dim iIndex As Integer
        Dim sStrategyName As String
        Dim asOrderedPaths(-1) As String

        'Initialize the first file
        sFile = Dir(UserAppPath & "\Strategies\*.ots", vbNormal)

        lCount = 0
        Do While Len(sFile) > 0
            'Add to the list if the extension is .ots
            If StrComp(Path.GetExtension(sFile), ".ots", CompareMethod.Text) = 0 Then
                ' A skipped file leaves lCount unchanged, so its slot is reused by the next file;
                ' the array can end one entry longer than the count.
                ReDim Preserve asOrderedPaths(lCount)
                sStrategyName = Path.GetFileNameWithoutExtension(sFile)

                'Have to validate if strategy name is too long (this can happen if a new file
                'is copied into the strategies directory.
                If Len(sStrategyName) > 34 Then
                    Log(TL("Strategy name is too long. Limit to %1 characters. Ignoring strategy %2", 34, sStrategyName))
                    'No need to copy the value into the array.  Just increment the array.
                    'Again need to do it here to enforce the error and not load the strategy 
                ElseIf Len(sStrategyName) <> Len(Trim(sStrategyName)) Then
                    Log(TL("Strategy name contains superseding or trailing spaces. Ignoring strategy %1", sStrategyName))
                    ''No need to copy the value into the array.  Just increment the array.
                ElseIf Not (goSecurity.OTXPS AndAlso XPSHiddenStrategy(sFile)) Then
                    asOrderedPaths(lCount) = UserAppPath & "\Strategies\" & sFile
                    'Update the index
                    lCount = lCount + 1
                End If
            End If

            'Next
            sFile = Dir()
        Loop

        'Order by strategy name length (increasing)
        ReDim asPaths(asOrderedPaths.Length - 1)
        iIndex = 0
        ' Paths are placed by name length, shortest first, keeping Dir order within a length:
        ' "AB", "A", "ABC" become "A", "AB", "ABC". Entries past the returned count stay empty.
        For nLenCount = 1 To 34
            For iOrderedCount = 0 To lCount - 1
                If Path.GetFileNameWithoutExtension(asOrderedPaths(iOrderedCount)).Length = nLenCount Then
                    asPaths(iIndex) = asOrderedPaths(iOrderedCount)
                    iIndex = iIndex + 1
                End If
            Next
        Next

        'Return the count
        GetAllStrategyFilePaths = iIndex
    End Function

    'For XPS Only
    Private Function XPSHiddenStrategy(ByVal sStrategy As String) As Boolean
        Dim objIni As CIni

        objIni = New CIni(UserAppPath & "\Strategies\" & sStrategy, "INI", "")
        ' A strategy without the XPS Hidden key is treated as visible.
        XPSHiddenStrategy = objIni.LoadData("XPS", "Hidden", False)
        objIni.Dispose()
    End Function

    Private Sub UpdateTimeFrameEnabledData(ByVal sStrategy As String, ByVal oDB As dao.Database)
        Dim oIni As CIni
        Dim bEnabled As Boolean
        Dim colInfo As SortedList
        Dim nIndex As Integer

        oIni = New CIni(oDB.Name, "INI", "", oDB)

        ' Only timeframes listed in the strategy's section are copied; other profile keys in that
        ' section are left as they are.
        If IsExistTimeFrameSectionStrategy(oIni, sStrategy) Then
            'Copy all the timeframes from the ods strategy rf to the profile for this strategy
            oIni.GetItemListInSection("TimeFrameEnabled_" & sStrategy, colInfo)
            For nIndex = 0 To colInfo.Count - 1
                bEnabled = oIni.LoadData("TimeFrameEnabled_" & sStrategy, CStr(colInfo.GetKey(nIndex)), False)
                ' Written only when the values differ, so unchanged keys cause no profile write.
                If bEnabled <> goProfileIni.LoadData("TimeFrameEnabled_" & sStrategy, CStr(colInfo.GetKey(nIndex)), False) Then
                    goProfileIni.SaveData("TimeFrameEnabled_" & sStrategy, CStr(colInfo.GetKey(nIndex)), bEnabled)
                End If
            Next
        End If

        oIni.Dispose()
        oIni = Nothing
    End Sub

    'Need to be careful about this as you can overwrite good results.
    Private Sub FileAddExtension_ContainSystemNotFound(ByVal sOrigFile As String)
        Dim sNewFile As String

        sNewFile = sOrigFile & ".ContainSystemNotFound"

        'If the file already has this extension, rename the file and repeat the process.
        If Len(Dir(sOrigFile, vbNormal)) > 0 Then
            'Only need to go to this depth.
            FileAddExtension_ContainSystemNotFound(sNewFile)
            File.Move(sOrigFile, sNewFile)

        End If

    End Sub

    'Load all of the strategy files in the /strategies directory
    Private Function LoadVerifyCompileStrategies(ByVal sBestStrategy As String, ByRef colValidStrategies As ArrayList, ByRef colStrategies As SortedList) As Boolean
        Dim bOK As Boolean
        Dim lIndex As Integer
        Dim lStrategyCount As Integer
        Dim nStep As Integer
        Dim asStrategyPaths() As String 'tells the order in which the strategies are loaded and compiled

        Try
            'Get all of the Strategy file paths
            nStep = 1

            lStrategyCount = GetAllStrategyFilePaths(asStrategyPaths)
            nStep = 2

            For lIndex = 0 To lStrategyCount - 1
                ' Or evaluates every call, so all strategies load in shortest-name-first order,
                ' and the result is True if at least one loaded.
                bOK = bOK Or LoadVerifyCompileStrategy(asStrategyPaths(lIndex), sBestStrategy, colValidStrategies, colStrategies)
            Next

            LoadVerifyCompileStrategies = bOK

        Catch ex As Exception
            Log("LoadVerifyCompileStrategies failure. Step=" & nStep)
            Throw ex
        End Try

    End Function

End Class
