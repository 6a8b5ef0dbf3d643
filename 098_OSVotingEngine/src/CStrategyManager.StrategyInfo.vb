' Keeps the manager's per-strategy enable flags, analysis flag and settings date in the profile
' ini. It looks up loaded strategies in mcolStrategies, keyed by full .ots path, and forwards
' result lookups and deletions to the strategy objects and the normal and DSS results managers.
' GetStrategiesInfo calls GetStrategyInfo for each strategy file and reuses mcolStrategyInfoCache
' entries whose recorded write time still matches the file, so only new or changed files are
' opened. A strategy that is not loaded is opened on demand through DAO plus a Jet OLE DB
' connection and closed again once its data is read. Most members wrap their body in the same
' filter, which passes native exception pointers to FilterNativeException and logs through
' LogError.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports EldeLin
Imports OSUtility

Partial Public Class CStrategyManager
    Inherits CStrategyBlockBase
    Implements IStrategyManager

#Region "Member Variables"

    'The strategies in the project

    'The strategies currently on the server

    'Cached strategy info, keyed by strategy file path

#End Region

#Region "IStrategyManager"

    ''' <summary>
    ''' Disables a strategy, will be back on next launch.
    ''' </summary>
    ''' <param name="sStrategy">The full path to the strategy.</param>
    ''' <remarks></remarks>
    Public Sub DisableStrategy(ByVal sStrategy As String) Implements IStrategyManager.DisableStrategy

        ' The Catch filter fills this through FilterNativeException before the stack unwinds, so
        ' it must be declared ahead of the Try; the same pattern recurs in most members below.
        Dim sNativeInfo As String = String.Empty

        Try
            Dim sPath As String

            sPath = sStrategy

            ' Writes False under the Strategies section with the given string as the key; only the
            ' profile ini entry changes, and the strategy object in mcolStrategies is left as it
            ' is.
            goProfileIni.SaveData("Strategies", sPath, False)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            ' Runs only when the filter accepts the exception; the Sub then returns normally, so
            ' the caller sees no error beyond the log entry.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

    ''' <summary>
    ''' Disables all strategies, will be back on next launch.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub DisableAllStrategies()

        Dim sNativeInfo As String = String.Empty

        Dim oStrategy As CStrategyMain
        Dim oServerStrategy As String

        Try
            ' Loaded strategies are written under their UniqueID; server strategies are written
            ' under the string value stored in mcolServerStrategies.
            For Each oStrategy In mcolStrategies.Values
                goProfileIni.SaveData("Strategies", oStrategy.UniqueID, False)
            Next

            For Each oServerStrategy In mcolServerStrategies.Values
                goProfileIni.SaveData("Strategies", oServerStrategy, False)
            Next
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

    Public Sub EnableAnalysis(ByVal bEnable As Boolean)
        Dim sNativeInfo As String = String.Empty
        Try
            ' Stored under Analysis/Enabled, the same key IsAnalysisEnabled reads.
            goProfileIni.SaveData("Analysis", "Enabled", bEnable)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub
    Public Function IsAnalysisEnabled() As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            ' True is passed as the fallback, so analysis counts as enabled until a False has been
            ' saved; if the read throws and the filter catches it, the function returns False, the
            ' Boolean default.
            IsAnalysisEnabled = goProfileIni.LoadData("Analysis", "Enabled", True)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Function StrategyLoaded(ByVal sStrategy As String) As Boolean Implements IStrategyManager.StrategyLoaded
        Dim sNativeInfo As String = String.Empty
        Try
            ' Turns a bare name into the key form of mcolStrategies, e.g. "Trend" becomes
            ' UserAppPath & "\Strategies\Trend.ots"; the match is on that exact string, so a name
            ' that already carries the extension will not be found.
            StrategyLoaded = mcolStrategies.ContainsKey(UserAppPath & "\Strategies\" & sStrategy & ".ots")
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function
#End Region

#Region "IStrategyManager"


    Public Function GetStrategy(ByVal sPath As String) As CStrategyBlockBase

        'Do our exception handler thing
        Dim sNativeInfo As String = String.Empty

        Try
            ' An unknown path becomes an exception so it goes through the shared filter and log;
            ' if the filter catches it the function returns Nothing, which is why IsAIStrategy
            ' tests the result for Nothing.
            If Not mcolStrategies.Contains(sPath) Then Throw New Exception("GetStrategy called with invalid strategy: " & sPath)

            GetStrategy = CType(mcolStrategies.Item(sPath), CStrategyMain)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    Public Function GetStrategyByUniqueId(ByVal sUniqueId As String) As CStrategyBlockBase Implements IStrategyManager.GetStrategyByUniqueId

        'Do our exception handler thing
        Dim sNativeInfo As String = String.Empty

        Try
            Dim oStrategy As CStrategyMain
            ' Linear scan of loaded strategies that skips Nothing entries; String.CompareTo is
            ' case-sensitive, so "abc" does not match "ABC". The first match wins, and no match
            ' returns Nothing.
            For Each oStrategy In mcolStrategies.Values
                If oStrategy IsNot Nothing AndAlso oStrategy.UniqueID.CompareTo(sUniqueId) = 0 Then
                    Return oStrategy
                End If
            Next

            Return Nothing
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    Public Property BoostPriority As Boolean
        Get
            'Do our exception handler thing
            Dim sNativeInfo As String = String.Empty

            Try
                ' Only the getter is wrapped in the filter; the setter just stores the flag and
                ' persists nothing.
                BoostPriority = mbBoostPriority
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal bBoostPriority As Boolean)
            mbBoostPriority = bBoostPriority
        End Set
    End Property

    Public Sub ResetGAData()

        'Do our exception handler thing
        Dim sNativeInfo As String = String.Empty

        Dim oStrategy As CStrategyMain

        Try
            ' Forwards the reset to each loaded strategy, skipping Nothing entries; server
            ' strategies are not part of this loop.
            For Each oStrategy In mcolStrategies.Values
                If oStrategy IsNot Nothing Then oStrategy.ResetGAData()
            Next
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

    Public Property StrategyManagerSettingsDate As DateTime
        Get
            'Do our exception handler thing
            Dim sNativeInfo As String = String.Empty

            Try
                ' Returns the cached field only; the setter writes the ini, but the ini is not
                ' reread here.
                StrategyManagerSettingsDate = mdSettingsDate
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal dSettingsDate As DateTime)
            'Create our profile db object
            Dim oIniDB As CIni

            ' Each set opens the profile ini at msProfilePath with msUniqueID, writes
            ' General/ConfigDate at once and disposes the CIni, so the value is saved on every
            ' assignment.
            oIniDB = New CIni(msProfilePath, msUniqueID)

            'Set the strategy manager config date
            mdSettingsDate = dSettingsDate
            oIniDB.SaveData("General", "ConfigDate", mdSettingsDate)

            'Clean up
            oIniDB.Dispose()
        End Set
    End Property

    ''' <summary>
    ''' Replaces a strategy's timeframe set. It clears first so earlier selections do not survive,
    ''' then sets the AllTimeframes flag, then enables the first nNumPCs periodicity/compression
    ''' pairs. Both arrays are read in parallel by index and must each hold at least nNumPCs items;
    ''' with nNumPCs of 0 only the clear and the flag take effect.
    ''' </summary>
    Private Sub EnableStrategyTimeframes(ByVal oStrategy As CStrategyMain, ByVal bAll As Boolean, ByVal nNumPCs As Integer, ByRef anPeriodicity() As enuPeriodicity, ByRef anCompression() As Short)

        Dim i As Integer

        'First, clear out all timeframes
        oStrategy.ClearEnabledTimeframes()

        'Are we enabling all timeframes?
        oStrategy.AllTimeframes = bAll

        'Loop through and enable each timeframe
        For i = 0 To nNumPCs - 1
            ' Pair i comes from the same index in both arrays, e.g. anPeriodicity(1) goes with
            ' anCompression(1).
            oStrategy.EnableTimeframe(anPeriodicity(i), anCompression(i))
        Next i

    End Sub

#End Region

#Region "Voting Diagnostics"
    Public Overrides Sub DeleteSymbolResults(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, nSymbolType As enuSymbolType)

        Dim sNativeInfo As String = String.Empty

        Dim oStrategy As CStrategyMain

        Try
            For Each oStrategy In mcolStrategies.Values
                ' Each loaded strategy deletes its own copy of the symbol's results first; the
                ' shared normal and DSS results managers follow, and each is skipped if it was
                ' never created.
                oStrategy.DeleteSymbolResults(sSymbol, sCountry, sExchange, nSymbolType)
            Next oStrategy

            'Delete the results
            If moResultsMgr IsNot Nothing Then
                moResultsMgr.DeleteSymbolResults(sSymbol, sCountry, sExchange, CType(nSymbolType, enuSymbolType))
            End If
            'Delete the results
            If moResultsMgrDSS IsNot Nothing Then
                moResultsMgrDSS.DeleteSymbolResults(sSymbol, sCountry, sExchange, CType(nSymbolType, enuSymbolType))
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

    Public Function GetResult(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bDSS As Boolean) As CVotingResultBase Implements IStrategyManager.GetResult

        Dim sNativeInfo As String = String.Empty

        Try
            ' bDSS picks which results manager answers, and a missing manager yields Nothing
            ' rather than an error. Lookups are scoped by this manager's msUniqueID plus symbol,
            ' country, exchange and type.
            If bDSS Then
                If moResultsMgrDSS Is Nothing Then Return Nothing
                Return moResultsMgrDSS.GetResult(msUniqueID, sSymbol, sCountry, sExchange, nSymbolType)
            Else
                If moResultsMgr Is Nothing Then Return Nothing
                Return moResultsMgr.GetResult(msUniqueID, sSymbol, sCountry, sExchange, nSymbolType)
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    Public Function GetSignals(ByVal oBinReader As IO.BinaryReader, ByVal adActualDPDates() As Date, ByVal oConditionsMgr As CConditionManager) As CVotingSignalsBase Implements IStrategyManager.GetSignals

        Dim sNativeInfo As String = String.Empty

        Try
            ' Builds the concrete CVotingSignals from the reader, the actual data-point dates and
            ' the conditions manager, and returns it as the base type the interface declares.
            Return New CVotingSignals(oBinReader, adActualDPDates, oConditionsMgr)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

#End Region

#Region "Strategy Info"

    Public Function GetStrategiesInfo(ByRef atStrategyInfo() As TypeStrategyRecord, ByVal bIncludeServerStrategies As Boolean) As Integer Implements IStrategyManager.GetStrategiesInfo

        Dim atServerStrategies() As TypeStrategyRecord
        Dim asStrategyPaths() As String
        Dim sNativeInfo As String = String.Empty

        Try
            Dim frmProg As New frmProgress
            Dim oCachedInfo As CCachedStrategyInfo
            Dim dFileDate As Date
            Dim nNumStrategies As Integer
            Dim nNumServerStrategies As Integer = 0

            Try
                ' Fills asStrategyPaths and returns how many of its entries the loop below uses.
                nNumStrategies = GetAllStrategyFilePaths(asStrategyPaths)

                ' Sized for every entry up front; with no strategy files the upper bound is -1,
                ' which gives an empty array and a return value of 0.
                ReDim atStrategyInfo(nNumStrategies + nNumServerStrategies - 1)

                Dim i As Integer
                For i = 0 To nNumStrategies - 1
                    ' The UTC last-write time is the cache's freshness test, so any change to the
                    ' file forces a reread, even one that leaves the info unchanged.
                    dFileDate = IO.File.GetLastWriteTimeUtc(asStrategyPaths(i))

                    'Use the cached info if the strategy file hasn't changed
                    If mcolStrategyInfoCache.TryGetValue(asStrategyPaths(i), oCachedInfo) Then
                        ' An exact date match reuses the stored record and skips both the file
                        ' read and the progress update for this file.
                        If oCachedInfo.StrategyFileDate = dFileDate Then
                            atStrategyInfo(i) = oCachedInfo.StrategyRecord
                            Continue For
                        End If
                    Else
                        ' On first sight of a path the entry is added now and filled after
                        ' GetStrategyInfo below; a stale entry falls through to that same refill
                        ' and is overwritten in place.
                        oCachedInfo = New CCachedStrategyInfo
                        mcolStrategyInfoCache.Add(asStrategyPaths(i), oCachedInfo)
                    End If

                    GetStrategyInfo(asStrategyPaths(i), atStrategyInfo(i))
                    oCachedInfo.StrategyRecord = atStrategyInfo(i)
                    oCachedInfo.StrategyFileDate = dFileDate

                    ' Percentage of files handled so far, using floating division and CInt's
                    ' round-half-to-even rule; e.g. the 3rd of 8 files gives 3 / 8 * 100 = 37.5,
                    ' which rounds to 38.
                    frmProg.UpdateProgress(CInt((i + 1) / nNumStrategies * 100))
                Next i

                For i = 0 To nNumServerStrategies - 1
                    atStrategyInfo(i + nNumStrategies) = atServerStrategies(i)
                Next i

                Return nNumStrategies + nNumServerStrategies
            Finally
                ' Runs whether the loop finished, returned or threw, so the progress form is
                ' always closed.
                If frmProg IsNot Nothing Then
                    frmProg.Close()
                    frmProg = Nothing
                End If
            End Try
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    Public Function IsAIStrategy(ByVal sStrategyName As String) As Boolean Implements IStrategyManager.IsAIStrategy

        Dim sNativeInfo As String = String.Empty

        Try
            ' A strategy that goVote reports as disabled is never treated as AI, even if its tree
            ' holds AI blocks.
            If Not goVote.IsStrategyEnabled(sStrategyName) Then Return False

            Dim oStrategy As CStrategyMain
            Dim sPath As String = UserAppPath & "\Strategies\" & sStrategyName & ".ots"

            oStrategy = GetStrategy(sPath)
            If oStrategy Is Nothing Then Return False

            ' A scoring block, at least one GA signals block, or a consensus block each make it an
            ' AI strategy; the checks stop at the first hit.
            If CStrategyMain.GetScoringBlock(oStrategy.VotingTree) IsNot Nothing Then Return True

            Dim colGABlocks As List(Of CBlockGASignals) = Nothing
            If CStrategyMain.GetGASignalsBlocks(oStrategy.VotingTree, colGABlocks) > 0 Then Return True

            If CStrategyMain.GetConsensusBlock(oStrategy.VotingTree) IsNot Nothing Then Return True

            Return False
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    Public Function IsTrainedGAStrategy(ByVal sStrategyName As String, ByVal bTrainedOnly As Boolean, ByRef oTrainedGA As CStrategyBlockBase) As Boolean Implements IStrategyManager.IsTrainedGAStrategy

        Dim colGABlocks As List(Of CBlockGASignals)
        Dim bKBFlag As Boolean
        Dim nKBValue1 As Integer
        Dim nKBValue2 As Integer
        Dim bLoadedHere As Boolean
        Dim bFound As Boolean
        Dim oDB As dao.Database
        Dim oConn As OleDb.OleDbConnection
        Dim sNativeInfo As String = String.Empty

        Try
            Dim oStrategy As CStrategyMain
            Dim sPath As String = UserAppPath & "\Strategies\" & sStrategyName & ".ots"

            ' A loaded strategy is used as it is. Otherwise the .ots file is opened through DAO
            ' and a Jet OLE DB connection to the same file, then added with AddStrategy, and
            ' bLoadedHere records that it must be removed again.
            If mcolStrategies.Contains(sPath) Then
                oStrategy = GetStrategy(sPath)
            Else
                ' Without a DAO engine the strategy cannot be loaded, so the answer is False.
                If goDBEngine() Is Nothing Then Return False

                'Load the strategy temporarily
                oDB = goDBEngine().OpenDatabase(sPath, False, False, Nothing)
                oConn = New OleDb.OleDbConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & oDB.Name)
                oConn.Open()
                oStrategy = AddStrategy(sPath, oDB, oConn, True)
                bLoadedHere = True
            End If

            If oStrategy Is Nothing Then Return False

            If CStrategyMain.GetGASignalsBlocks(oStrategy.VotingTree, colGABlocks) > 0 Then
                For Each oGABlock As CBlockGASignals In colGABlocks
                    ' AndAlso binds tighter than OrElse, so this means Not bTrainedOnly OrElse
                    ' (Not GADynamic AndAlso KBExists). With bTrainedOnly False the first GA block
                    ' is taken; otherwise only a non-dynamic block whose KBExists returns True
                    ' qualifies. The KB flag and values it outputs are not used afterwards.
                    If Not bTrainedOnly OrElse Not oGABlock.GADynamic AndAlso oGABlock.KBExists(bKBFlag, nKBValue1, nKBValue2) Then
                        bFound = True
                        ' oTrainedGA is assigned only on a match; when nothing is found it keeps
                        ' whatever value the caller passed in.
                        oTrainedGA = oGABlock
                        Exit For
                    End If
                Next
            End If

            'Unload the temporary strategy
            If bLoadedHere Then
                ' The temporary strategy is removed from the manager before the OLE DB connection
                ' is closed, and the DAO database it was loaded from is closed last.
                RemoveStrategy(sPath)
                oConn.Close()
                oConn.Dispose()
                oConn = Nothing
                oDB.Close()
                oDB = Nothing
            End If

            Return bFound
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Fills one record from the strategy file's Ini data. Errors are caught here, logged with the
    ''' strategy name and flagged through SetErrorOccurred rather than propagated, so
    ''' GetStrategiesInfo goes on to the next file; the record then holds whatever was set before
    ''' the failure, such as sName.
    ''' </summary>
    Private Sub GetStrategyInfo(ByVal sStrategyPath As String, ByRef tStrategyInfo As TypeStrategyRecord)

        Try
            ' With no DAO engine the record is left untouched, including its name.
            If goDBEngine() Is Nothing Then Exit Sub

            tStrategyInfo.sName = IO.Path.GetFileNameWithoutExtension(sStrategyPath)

            Dim oIni As New CIni(sStrategyPath, "Ini")

            'Older strategies need their info written first
            If Not CStrategyMain.HasStrategyInfo(oIni) Then
                ' The strategy is loaded with a UniqueID taken from the file name and the current
                ' profile's results file, then saved back to the same path before any info is
                ' read.
                Dim oDB As dao.Database = goDBEngine().OpenDatabase(sStrategyPath, False, False, Nothing)
                Dim oConn As New OleDb.OleDbConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & oDB.Name)
                oConn.Open()

                Dim oStrategy As New CStrategyMain With {.UniqueID = IO.Path.GetFileNameWithoutExtension(sStrategyPath)}
                oStrategy.LoadSettings(sStrategyPath, msProfilePath, UserAppPath & "\Results\" & msProfileName & ".otr", "", oDB, oConn)

                oConn.Close()
                oConn.Dispose()
                oConn = Nothing

                ' Runs after the OLE DB connection is closed and before SaveSettings; DAO's
                ' dbRefreshCache finishes pending writes and refreshes its cached view of the
                ' database file.
                CVotingEngineLib.ForceGCShared()
                goDBEngine().Idle(dao.IdleEnum.dbRefreshCache)

                oStrategy.SaveSettings(sStrategyPath, False)
                oStrategy.Dispose()

                oDB.Close()
                oDB = Nothing

                oIni.Dispose()
                ' The old CIni is disposed and a new one is opened on the same file, so the reads
                ' below go through a fresh object after the save.
                oIni = New CIni(sStrategyPath, "Ini")
            End If

            ' The four flags are written straight into the record's fields; the notes fall back to
            ' an empty string when the item is absent.
            CStrategyMain.GetStrategyInfo(oIni, tStrategyInfo.bMechanicalExits, tStrategyInfo.bNonOptimized, tStrategyInfo.bDynOptimized, tStrategyInfo.bUsesOptions)
            tStrategyInfo.sNotes = oIni.LoadData(CStrategyMain.INI_SECTION_STRATEGY_INFO, CStrategyMain.INI_ITEM_NOTES, "")

            oIni.Dispose()
        Catch ex As Exception
            Log("GetStrategiesInfo failure - Strategy: " & IO.Path.GetFileNameWithoutExtension(sStrategyPath) & ", Error: " & ex.Message)
            SetErrorOccurred(True)
        End Try

    End Sub

    Public Sub DeleteStrategyResults(ByVal sResultsPath As String, ByVal sStrategy As String)

        Dim sNativeInfo As String = String.Empty

        Try
            ' Delegates to the shared CResultsMgr routine for the given results file and strategy
            ' name; this method does not touch the loaded strategies or this manager's own results
            ' managers.
            OSDataStoreAPI.CResultsMgr.DeleteAllResults(sResultsPath, sStrategy)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

#End Region


End Class
