' Keeps the locally loaded strategies, keyed by file path, and a separate list of server strategy
' names, and exposes counts, index lookups and enable flags through IStrategyManager. AddStrategy
' registers a CStrategyMain and can initialize it. RemoveStrategy and DeleteStrategy dispose it,
' delete its compiled scripts and disable it in the profile ini. Reset disposes every strategy and
' both results managers before emptying the lists, while ResetCache only clears caches and keeps
' everything loaded. Each public member passes exceptions through the native-exception filter; any
' it accepts are logged and swallowed, so the member returns its default value.
Option Strict Off
Option Explicit On

Imports System.Diagnostics
Imports OSDataStoreAPI
Imports EldeLin
Imports OSIndicators
Imports OSVBA
Imports OSUtility
Imports System.IO
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic
Imports System.Collections.Generic

<Microsoft.VisualBasic.ComClass("2026B99B-7D97-4E71-AB36-A97A49DE999F", "8C292A6B-D54F-409E-BA0C-CFEF8CD67F41")> _
Partial Public Class CStrategyManager
    Inherits CStrategyBlockBase
    Implements OSUtility.IStrategyManager

    ''' <summary>
    ''' Raised by AddStrategy (loaded strategies only) and by AddServerStrategy, each with a
    ''' strategy ID or name; RemoveStrategy raises StrategyRemoved with the ID it read before
    ''' disposing.
    ''' </summary>
    Public Event BestStrategyChanged As BestStrategyChangedEventHandler
    Public Event StrategyAdded As StrategyAddedEventHandler
    Public Event StrategyRemoved As StrategyRemovedEventHandler

    Private mbBoostPriority As Boolean

    Private msProfilePath As String
    Private msProfileName As String

    Private moResultsMgr As OSDataStoreAPI.CResultsMgr
    Private moResultsMgrDSS As OSDataStoreAPI.CResultsMgr

    ''' <summary>
    ''' Local strategies: key is the path string exactly as given to AddStrategy, value is its
    ''' CStrategyMain. Being a SortedList, index order is key order, which is what LocalStrategy and
    ''' Strategy(Integer) index into.
    ''' </summary>
    Private mcolStrategies As SortedList
    ''' <summary>
    ''' Server strategy names, each stored with the name as both key and value, so GetByIndex
    ''' returns the name itself.
    ''' </summary>
    Private mcolServerStrategies As SortedList

    Private mcolStrategyInfoCache As Dictionary(Of String, CCachedStrategyInfo)

    Private mcolPeriods As SortedList

    Private moVote As CBlockVoting
    Private moRanking As CBlockSystemRanking
    Private moStops As CBlockStops

    Dim mdChangedBackTest As Date

    ''' <summary>
    ''' Symbol table and its count; Reset empties the array to zero length and sets the count to 0
    ''' together, so the two stay in step.
    ''' </summary>
    Private matSymbols() As tSymbol
    Private mnNumSymbols As Integer

    Private Const INI_ITEM_DATE_TRAINING As String = "NeuralNetwork Training Date"
    Private Const INI_SECT_TODO As String = "To Do List"
    Private Const INI_ITEM_DATE_TEST_PERIOD As String = "Test Period Date"
    Dim mbLoadingStrategies As Boolean
    Private mbExitOnReversingSignals As Boolean
    Private mbUseReinforcingSignals As Boolean
    Private msBadSystemNames As String

    Private mbValidateStrategySystemsCalled As Boolean

    Private mbMarketState As Boolean
    Private msMarketStateSymbol As String
    Private moSWMarketState As CVBAFuncBool

    Private mbAIStrategy As Boolean

    ''' <summary>
    ''' A new manager holds no strategies, periods or symbols. Its own ranking, vote and stops blocks are new ones, each
    ''' known by its block name, as the flowchart names a new block.
    ''' </summary>
    Public Sub New()
        mcolStrategies = New SortedList
        mcolServerStrategies = New SortedList
        mcolStrategyInfoCache = New Dictionary(Of String, CCachedStrategyInfo)
        ' The CPeriod instance is passed as the list's comparer, so periods are ordered by
        ' CPeriod's comparison rather than the default one.
        mcolPeriods = New SortedList(New CPeriod)
        ' ReDim to -1 leaves a zero-length array rather than Nothing, so code reading the bounds
        ' sees an empty table instead of a null.
        ReDim matSymbols(-1)

        moRanking = New CBlockSystemRanking
        moRanking.UniqueID = moRanking.Name()
        moVote = New CBlockVoting
        moVote.UniqueID = moVote.Name()
        moStops = New CBlockStops
        moStops.UniqueID = moStops.Name()
    End Sub

    ''' <summary>
    ''' Stores the full path and derives the profile name from it without folder or extension; for
    ''' example "Profiles\Main.ini" gives "Main".
    ''' </summary>
    Public WriteOnly Property ProfilePath() As String
        Set(ByVal Value As String)
            Dim sNativeInfo As String = String.Empty
            Try

                msProfilePath = Value

                msProfileName = Path.GetFileNameWithoutExtension(Value)

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Forwards the cache reset to every loaded strategy and to whichever results managers exist.
    ''' Nothing is disposed or removed, unlike Reset.
    ''' </summary>
    Public Overrides Sub ResetCache()

        Dim loItem As CStrategyMain
        Dim sNativeInfo As String = String.Empty

        Try

            For Each loItem In mcolStrategies.Values
                loItem.ResetCache()
            Next

            If moResultsMgr IsNot Nothing Then moResultsMgr.ResetCache()
            If moResultsMgrDSS IsNot Nothing Then moResultsMgrDSS.ResetCache()

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

    ''' <summary>
    ''' Each strategy is disposed before the list is cleared, because once Clear runs the objects
    ''' can no longer be reached to release them. Server names are cleared without StrategyRemoved
    ''' events, and the period list is left as it is.
    ''' </summary>
    Public Sub Reset() Implements OSUtility.IStrategyManager.Reset
        Dim loStrategy As CStrategyMain

        Dim sNativeInfo As String = String.Empty
        Try

            For Each loStrategy In mcolStrategies.Values
                Call CType(loStrategy, IDisposable).Dispose()
            Next loStrategy

            If moResultsMgr IsNot Nothing Then
                ' Setting the manager to Nothing after Dispose makes the IsNot Nothing checks here
                ' and in ResetCache skip it until a new one is assigned.
                moResultsMgr.Dispose()
                moResultsMgr = Nothing
            End If
            If moResultsMgrDSS IsNot Nothing Then
                moResultsMgrDSS.Dispose()
                moResultsMgrDSS = Nothing
            End If

            mcolStrategies.Clear()
            mcolServerStrategies.Clear()
            ' The settings date goes back to the zero Date value, marking the settings as never
            ' changed.
            mdSettingsDate = #12:00:00 AM#
            ReDim matSymbols(-1)
            mnNumSymbols = 0

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub


    ''' <summary>
    ''' Convenience overload that passes Nothing for both the DAO database and the OleDb connection.
    ''' </summary>
    Public Function AddStrategy(ByVal sPath As String, ByVal bLoad As Boolean) As CStrategyMain
        Dim sNativeInfo As String = String.Empty
        Try

            AddStrategy = AddStrategy(sPath, Nothing, Nothing, bLoad)

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Returns the new CStrategyMain, or Nothing when the duplicate check or the load throws and
    ''' the filter swallows the exception. Callers that later use Strategy(name) or DeleteStrategy
    ''' must pass a path in the form UserAppPath\Strategies\name.ots, because those methods rebuild
    ''' the key that way and look it up as a string.
    ''' </summary>
    Public Function AddStrategy(ByVal sPath As String, ByVal oDB As dao.Database, ByVal oADOConn As System.Data.OleDb.OleDbConnection, ByVal bLoad As Boolean) As CStrategyMain

        Dim sNativeInfo As String = String.Empty

        Try

            Dim loStrategy As New CStrategyMain


            If mcolStrategies.Contains(sPath) Then
                ' A second add of the same path throws before anything is changed, so the existing
                ' entry and its object stay untouched.
                Throw New Exception("AddStrategy: duplicate strategy - " & sPath)
            Else
                ' The entry is registered before InitStrategy runs, and is taken out of the list
                ' again if loading fails. With bLoad False it is added uninitialized and no
                ' StrategyAdded event is raised.
                mcolStrategies.Add(sPath, loStrategy)
                If bLoad Then
                    Try
                        InitStrategy(loStrategy, sPath, oDB, oADOConn)
                    Catch
                        mcolStrategies.Remove(sPath)
                        Throw
                    End Try
                    ' The ID is read after InitStrategy, so listeners get the ID the strategy has
                    ' once it is loaded.
                    RaiseEvent StrategyAdded(loStrategy.UniqueID)
                End If
            End If


            AddStrategy = loStrategy


        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Has no handler of its own, so a duplicate name throws straight to the caller; a new name is
    ''' stored and announced through StrategyAdded.
    ''' </summary>
    Private Sub AddServerStrategy(ByVal sStrategyName As String)

        If mcolServerStrategies.Contains(sStrategyName) Then
            Throw New Exception("AddServerStrategy: duplicate strategy - " & sStrategyName)
        Else
            mcolServerStrategies.Add(sStrategyName, sStrategyName)
            RaiseEvent StrategyAdded(sStrategyName)
        End If

    End Sub


    ''' <summary>
    ''' An unknown path throws at once and is handled by the filter, so nothing is disposed, deleted
    ''' or raised for it.
    ''' </summary>
    Public Sub RemoveStrategy(ByVal sPath As String)

        Dim loStrategy As CStrategyMain
        Dim sStrategyID As String
        Dim sNativeInfo As String = String.Empty
        Try

            If Not mcolStrategies.Contains(sPath) Then
                Throw New Exception("RemoveStrategy called with invalid strategy: " & sPath)
            End If

            loStrategy = mcolStrategies.Item(sPath)
            ' The ID is taken before Dispose because it is still needed afterwards to delete the
            ' scripts and to raise StrategyRemoved.
            sStrategyID = loStrategy.UniqueID

            Call CType(loStrategy, IDisposable).Dispose()
            mcolStrategies.Remove(sPath)

            CIDE.DeleteProjectScripts(enuVBACompileProject.enuCompileStrategies, sStrategyID, Nothing)

            ' The key given to DisableStrategy is the bare file name, e.g.
            ' "...\Strategies\Trend.ots" gives "Trend", the same form EnableStrategy and
            ' IsStrategyEnabled use.
            Call DisableStrategy(Path.GetFileNameWithoutExtension(sPath))

            ' Stamping the settings date records that the strategy set has changed.
            StrategyManagerSettingsDate = Now

            RaiseEvent StrategyRemoved(sStrategyID)

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

    ''' <summary>
    ''' Takes a bare strategy name. For "Trend" it builds UserAppPath\Strategies\Trend.ots, unloads
    ''' it only when StrategyLoaded says it is loaded, removes its TimeFrameEnabled_Trend profile
    ''' section, deletes the file if present and deletes its compiled project.
    ''' </summary>
    Public Sub DeleteStrategy(ByVal sStrategy As String)
        Dim sPath As String

        Dim sNativeInfo As String = String.Empty
        Try

            sPath = modAppUtils.UserAppPath & "\Strategies\" & sStrategy & ".ots"

            If StrategyLoaded(sStrategy) Then
                RemoveStrategy(sPath)
            End If

            goProfileIni.DeleteSection("TimeFrameEnabled_" & sStrategy)

            ' Dir returns an empty string when the file is missing, so Len is 0 and Kill is
            ' skipped; with Option Strict Off any nonzero length counts as True.
            If Len(Dir(sPath)) Then
                Kill(sPath)
            End If

            CIDE.DeleteProject(enuVBACompileProject.enuCompileStrategies, sStrategy)

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

    ''' <summary>
    ''' Counts only local strategies; server names are not included, so this equals
    ''' NumLocalStrategies.
    ''' </summary>
    Public Function NumStrategies() As Integer Implements OSUtility.IStrategyManager.NumStrategies

        Dim sNativeInfo As String = String.Empty
        Try


            NumStrategies = mcolStrategies.Count

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    Public Function NumLocalStrategies() As Integer Implements OSUtility.IStrategyManager.NumLocalStrategies

        Dim sNativeInfo As String = String.Empty
        Try


            NumLocalStrategies = mcolStrategies.Count

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    Public Function NumServerStrategies() As Integer Implements OSUtility.IStrategyManager.NumServerStrategies

        Dim sNativeInfo As String = String.Empty

        Try


            NumServerStrategies = mcolServerStrategies.Count

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try


    End Function


    ''' <summary>
    ''' Index is zero-based over the path-sorted list and returns the strategy's UniqueID, not its
    ''' path; an out-of-range index throws inside GetByIndex and goes through the filter.
    ''' </summary>
    Public Function LocalStrategy(ByVal nIndex As Integer) As String Implements OSUtility.IStrategyManager.LocalStrategy

        Dim sNativeInfo As String = String.Empty
        Try


            LocalStrategy = CType(mcolStrategies.GetByIndex(nIndex), CStrategyMain).UniqueID

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try


    End Function


    ''' <summary>
    ''' Zero-based index into the name-sorted server list; returns the stored name.
    ''' </summary>
    Public Function ServerStrategy(ByVal nIndex As Integer) As String Implements OSUtility.IStrategyManager.ServerStrategy

        Dim sNativeInfo As String = String.Empty
        Try


            ServerStrategy = DirectCast(mcolServerStrategies.GetByIndex(nIndex), String)


        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try


    End Function

    ''' <summary>
    ''' Same lookup as LocalStrategy: the UniqueID at a zero-based position in path order.
    ''' </summary>
    Public Function Strategy(ByVal nIndex As Integer) As String Implements OSUtility.IStrategyManager.Strategy

        Dim sNativeInfo As String = String.Empty

        Try

            Strategy = CType(mcolStrategies.GetByIndex(nIndex), CStrategyMain).UniqueID

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Rebuilds the path from the name the same way DeleteStrategy does and throws when that path
    ''' is not loaded; for "Trend" the key looked up is UserAppPath\Strategies\Trend.ots.
    ''' </summary>
    Public Function Strategy(ByVal sStrategyName As String) As CStrategyMain

        Dim sPath As String

        Dim sNativeInfo As String = String.Empty
        Try


            sPath = modAppUtils.UserAppPath & "\Strategies\" & sStrategyName & ".ots"

            If Not mcolStrategies.Contains(sPath) Then
                Throw New Exception("Strategy called with invalid strategy: " & sPath)
            End If

            Strategy = mcolStrategies.Item(sPath)

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' The first read only decides whether GetStrategiesInfo runs. The returned flag always comes
    ''' from the second GetStrategyInfo call on a new CIni for the same path, so flags set by the
    ''' first read are replaced.
    ''' </summary>
    Public Function IsMechanicalStrategy(ByVal sStrategyPath As String) As Boolean
        Dim asStrat() As TypeStrategyRecord

        Dim sNativeInfo As String = String.Empty
        Try

            Dim bEnabled As Boolean, bMechanical As Boolean
            Dim bNonOptimized As Boolean

            Dim loIni As New CIni(sStrategyPath, "Ini")
            If Not CStrategyMain.GetStrategyInfo(loIni, bEnabled, bMechanical, bNonOptimized, False) Then
                Call GetStrategiesInfo(asStrat, False)
            End If
            loIni.Dispose()

            Dim loIniStrat As New CIni(sStrategyPath, "Ini")
            CStrategyMain.GetStrategyInfo(loIniStrat, bEnabled, bMechanical, bNonOptimized, False)
            loIniStrat.Dispose()
            IsMechanicalStrategy = bMechanical

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Follows the same two-read sequence as IsMechanicalStrategy and returns the non-optimized
    ''' flag from the second read.
    ''' </summary>
    Public Function IsNonOptimizedStrategy(ByVal sStrategyPath As String) As Boolean
        Dim asStrat() As TypeStrategyRecord

        Dim sNativeInfo As String = String.Empty
        Try


            Dim bEnabled As Boolean, bMechanical As Boolean
            Dim bNonOptimized As Boolean

            Dim loIni As New CIni(sStrategyPath, "Ini")
            If Not CStrategyMain.GetStrategyInfo(loIni, bEnabled, bMechanical, bNonOptimized, False) Then
                Call GetStrategiesInfo(asStrat, False)
            End If
            loIni.Dispose()

            Dim loIniStrat As New CIni(sStrategyPath, "Ini")
            CStrategyMain.GetStrategyInfo(loIniStrat, bEnabled, bMechanical, bNonOptimized, False)
            loIniStrat.Dispose()
            IsNonOptimizedStrategy = bNonOptimized

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Returns False for every input, including names held in the server list.
    ''' </summary>
    Public Function IsServerStrategy(ByVal sStrategy As String) As Boolean Implements OSUtility.IStrategyManager.IsServerStrategy


        Dim sNativeInfo As String = String.Empty
        Try


            IsServerStrategy = False

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function


    ''' <summary>
    ''' Reads the name's entry in the "Strategies" section of the profile ini; a name with no entry
    ''' reads as False, so strategies are disabled until enabled.
    ''' </summary>
    Public Function IsStrategyEnabled(ByVal sStrategy As String) As Boolean Implements OSUtility.IStrategyManager.IsStrategyEnabled


        Dim sNativeInfo As String = String.Empty
        Try


            IsStrategyEnabled = goProfileIni.LoadData("Strategies", sStrategy, False)

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try


    End Function

    ''' <summary>
    ''' Writes True under the name in the "Strategies" section, the value IsStrategyEnabled reads
    ''' back.
    ''' </summary>
    Public Sub EnableStrategy(ByVal sStrategy As String) Implements OSUtility.IStrategyManager.EnableStrategy

        Dim sNativeInfo As String = String.Empty
        Try


            goProfileIni.SaveData("Strategies", sStrategy, True)

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try


    End Sub


End Class
