' Exposes the strategy manager to COM callers and to the IStrategyManager and IStrategy
' interfaces. It does this by reading and writing the profile INI through goProfileIni, deleting
' signal queries from the profile database, and fanning result-database setup, teardown and symbol
' or timeframe queries out to every CStrategyMain in mcolStrategies. Time-frame checks combine the
' periods in mcolPeriods with per-strategy enablement looked up by period description. Every
' member wraps its body in the same pattern: the catch runs only when FilterNativeException
' accepts the exception, then logs it with native details appended. Because the error is not
' rethrown, functions return their default value (False, Nothing, Date.MinValue) after a logged
' failure.
Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports EldeLin
Imports OSIndicators
Imports MiviVio
Imports OSUtility
Imports System.Runtime.InteropServices
Imports System.Linq
Imports OSGraphs
Imports OSVBA

Partial Public Class CStrategyManager
    Inherits CStrategyBlockBase
    Implements _CStrategyManager
    Implements IStrategyManager
    Implements IStrategy

#Region "UNMANAGED CODE For COM Interface"

    ''' <summary>
    ''' Decides whether a strategy may run on a periodicity/compression pair. A strategy passes when
    ''' it is enabled for the exact period description, or for the catch-all "ALL" entry. If a
    ''' filtered exception is caught, the result stays False.
    ''' </summary>
    Public Function IsTimeFrameEnabledForStrategy(ByVal sStrategy As String, ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short) As Boolean Implements _CStrategyManager.IsTimeFrameEnabledForStrategy,
                                                                                                                                                                        IStrategyManager.IsTimeFrameEnabledForStrategy
        Const sPROCEDURE As String = "CStrategyManager.IsTimeFrameEnabledForStrategy"
        Dim bReturn As Boolean
        Dim bIsEnabled As Boolean
        Dim sNativeErrInfo As String = String.Empty

        Try

            ' Scans the manager's periods for any intraday base periodicity; the loop stops at the
            ' first hit, so the flag is False only when no period is intraday.
            Dim bHasMinuteStrategy As Boolean
            For Each x As CPeriod In mcolPeriods.Values
                If CPeriod.IsIntradayPeriodicity(x.BasePeriodicity) Then
                    bHasMinuteStrategy = True
                    Exit For
                End If
            Next

            Dim oTimeFrame As CPeriod = CProfile.GetPeriod(nPeriodicity, nCompression)
            ' Minute time frames get the "best minute performance" treatment only when no intraday
            ' period exists. For example, with periods Daily and Weekly and a request for 5-minute
            ' bars, this is True; with a 1-minute period already present, it is False.
            Dim bBestMinutePerformance As Boolean = Not bHasMinuteStrategy AndAlso oTimeFrame.Periodicity = enuPeriodicity.enuPeriodMinutes

            ' OrElse skips the "ALL" lookup whenever the specific description is already enabled;
            ' the fallback lookup never asks for best-minute handling.
            bIsEnabled = GetTimeFrameEnabled(sStrategy, oTimeFrame.Description, bBestMinutePerformance) OrElse GetTimeFrameEnabled(sStrategy, "ALL", False)
            bReturn = bIsEnabled
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeErrInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrInfo, False)
        End Try

        Return bReturn
    End Function

    ''' <summary>
    ''' Turns the market-state function on or off for a symbol. Both the flag and the symbol are
    ''' stored before the enable/disable branch, so they change even if compilation or wrapper
    ''' creation later fails.
    ''' </summary>
    Public Sub SetSWMarketState(ByVal bEnable As Boolean, ByVal sSymbol As String, ByVal sMarketState As String) Implements _CStrategyManager.SetSWMarketState,
                                                                                                                            IStrategyManager.SetSWMarketState

        Const PROCEDURE As String = "CStrategyManager.SetSWMarketState"
        Dim sNativeErrInfo As String = String.Empty
        Dim sError As String

        Try
            mbMarketState = bEnable
            msMarketStateSymbol = sSymbol

            If mbMarketState Then
                ' The user-defined VBA project for the current profile is compiled first, and only
                ' then is the "MarketState" boolean function wrapper created; any compile message
                ' lands in sError.
                Call CIDE.GetInstance().Compile(enuVBACompileProject.enuCompileUserDefined, goProfile.Name, False, False, False, False, Date.MinValue, sError)
                moSWMarketState = New CVBAFuncBool("MarketState")
            Else
                ' The null-conditional call makes disabling a no-op when no wrapper was ever
                ' created.
                moSWMarketState?.Dispose()
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeErrInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Removes the stored query definitions whose names contain "SignalStats" or
    ''' "MasterStrategySignals", matched case-insensitively through vbTextCompare. It returns
    ''' immediately when no profile database is open.
    ''' </summary>
    Public Sub KillSignalQueries()
        Const PROCEDURE As String = "KillSignalQueries"

        Dim Index As Integer
        Dim sNativeErrInfo As String = String.Empty
        Try

            If goGlobals.gdbProfile Is Nothing Then Exit Sub

            'Kill all standard Datasets
            For Index = goGlobals.gdbProfile.QueryDefs.Count - 1 To 0 Step -1
                If InStr(1, goGlobals.gdbProfile.QueryDefs(Index).Name, "SignalStats", vbTextCompare) > 0 Then
                    goGlobals.gdbProfile.QueryDefs.Delete(goGlobals.gdbProfile.QueryDefs(Index).Name)
                ElseIf InStr(1, goGlobals.gdbProfile.QueryDefs(Index).Name, "MasterStrategySignals", vbTextCompare) > 0 Then
                    goGlobals.gdbProfile.QueryDefs.Delete(goGlobals.gdbProfile.QueryDefs(Index).Name)
                End If
            Next Index

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeErrInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the neural network training date from the profile's "To Do List" section;
    ''' Date.MinValue comes back when the setting is absent or a logged error occurs.
    ''' </summary>
    Public Function TrainingDate() As Date
        Const PROCEDURE As String = "TrainingDate"
        Const SETTING_NAME As String = "NeuralNetwork Training Date"
        Const SECTION_TODO As String = "To Do List"
        Dim sINI As String
        Dim sNativeErrInfo As String = String.Empty

        Try
            sINI = SECTION_TODO

            TrainingDate = goProfileIni.LoadData(sINI, SETTING_NAME, Date.MinValue)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeErrInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Fills every ByRef argument from the profile INI, using the defaults below when a key is
    ''' missing. The defaults are a floating backtest of 250 bars, no forward test, a Daily/1 fixed
    ''' period, both fixed dates set to now, the net calculation method and zero slippage and
    ''' commissions. Section and key names must stay identical to those in SaveTestSettings so that
    ''' a save followed by a load round-trips.
    ''' </summary>
    Public Sub LoadTestSettings(ByRef bFloatingTestPeriod As Boolean,
                       ByRef nBackTestPeriod As Int32, ByRef nForwardTestPeriod As Int32,
                       ByRef oFixedPeriod As CPeriod,
                       ByRef dFixedStartDate As Date, ByRef dFixedEndDate As Date,
                       ByRef nProfitPerShare As enuCalculationMethod,
                       ByRef fSlippage As Single, ByRef fEntryCommission As Single, ByRef fExitCommission As Single,
                       ByRef bDontOptimize As Boolean, ByRef bOptimizedBackTest As Boolean) _
                       Implements _CStrategyManager.LoadTestSettings

        'CALLED BY OS PROGRAM
        Const PROCEDURE As String = "LoadTestSettings"
        Dim sNativeErrInfo As String = String.Empty

        Try
            bFloatingTestPeriod = goProfileIni.LoadData("Time Periods", "FloatingBacktest", True)
            nBackTestPeriod = goProfileIni.LoadData("Time Periods", "LenBT", 250)
            nForwardTestPeriod = goProfileIni.LoadData("Time Periods", "LenFT", 0)

            'Get Update Periodicity settings
            Dim nUpdatePeriodicity As enuPeriodicity = goProfileIni.LoadData("Time Periods", "UpdatePeriodicity", enuPeriodicity.enuPeriodDaily)
            Dim nUpdateCompression As Short = goProfileIni.LoadData("Time Periods", "UpdateCompression", 1)
            ' The fixed period is rebuilt from the two separately stored UpdatePeriodicity and
            ' UpdateCompression values.
            oFixedPeriod = New CPeriod(nUpdatePeriodicity, nUpdateCompression)

            dFixedStartDate = goProfileIni.LoadData("Time Periods", "FixedStartDate", [Now])
            dFixedEndDate = goProfileIni.LoadData("Time Periods", "FixedEndDate", [Now])

            nProfitPerShare = goProfileIni.LoadData("Profit Calculation", "CalculationMethod", enuCalculationMethod.enuCalculationMethodNet)
            fSlippage = goProfileIni.LoadData("Profit Calculation", "Slippage", 0.0!)
            fEntryCommission = goProfileIni.LoadData("Profit Calculation", "EntryCommission", 0.0!)
            fExitCommission = goProfileIni.LoadData("Profit Calculation", "ExitCommission", 0.0!)

            ' bDontOptimize is persisted under the "DontTestOpenPositions" key, not under a key
            ' matching its own name.
            bDontOptimize = goProfileIni.LoadData("Time Periods", "DontTestOpenPositions", False)

            bOptimizedBackTest = goProfileIni.LoadData("Time Periods", "DynamicBacktest", False)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeErrInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the same settings that LoadTestSettings reads, using the same sections and keys.
    ''' oFixedPeriod must not be Nothing, because its Periodicity and Compression are dereferenced.
    ''' </summary>
    Public Sub SaveTestSettings(ByVal bFloatingTestPeriod As Boolean,
                       ByVal nBackTestPeriod As Int32, ByVal nForwardTestPeriod As Int32,
                       ByVal oFixedPeriod As CPeriod,
                       ByVal dFixedStartDate As Date, ByVal dFixedEndDate As Date,
                       ByVal nProfitPerShare As enuCalculationMethod,
                       ByVal fSlippage As Single, ByVal fEntryCommission As Single, ByVal fExitCommission As Single,
                       ByVal bDontOptimize As Boolean, ByVal bOptimizedBackTest As Boolean) _
                       Implements _CStrategyManager.SaveTestSettings

        'CALLED BY OS PROGRAM

        Const PROCEDURE As String = "SaveTestSettings"
        Dim sNativeErrInfo As String = String.Empty

        Try
            goProfileIni.SaveData("Time Periods", "FloatingBacktest", bFloatingTestPeriod)
            goProfileIni.SaveData("Time Periods", "LenBT", nBackTestPeriod)
            goProfileIni.SaveData("Time Periods", "LenFT", nForwardTestPeriod)

            ' Enums and the Short compression are stored as Integer so that LoadData can convert
            ' them back through its typed default values.
            goProfileIni.SaveData("Time Periods", "UpdatePeriodicity", CType(oFixedPeriod.Periodicity, Integer))
            goProfileIni.SaveData("Time Periods", "UpdateCompression", CType(oFixedPeriod.Compression, Integer))

            goProfileIni.SaveData("Time Periods", "FixedStartDate", dFixedStartDate)
            goProfileIni.SaveData("Time Periods", "FixedEndDate", dFixedEndDate)

            goProfileIni.SaveData("Profit Calculation", "CalculationMethod", CType(nProfitPerShare, Integer))
            goProfileIni.SaveData("Profit Calculation", "Slippage", fSlippage)
            goProfileIni.SaveData("Profit Calculation", "EntryCommission", fEntryCommission)
            goProfileIni.SaveData("Profit Calculation", "ExitCommission", fExitCommission)

            goProfileIni.SaveData("Time Periods", "DontTestOpenPositions", bDontOptimize)

            goProfileIni.SaveData("Time Periods", "DynamicBacktest", bOptimizedBackTest)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeErrInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Timestamp of the last backtest change. The getter never returns a future time: a stored
    ''' value later than Now is overwritten with Now before being returned. For example, a value set
    ''' to tomorrow reads back as the current moment and stays clamped afterwards. The setter stores
    ''' values unchecked.
    ''' </summary>
    Public Property ChangedBackTest() As Date Implements _CStrategyManager.ChangedBackTest
        Get
            Const PROCEDURE As String = "ChangedBackTest.Get"

            Dim dTemp As Date
            Dim sNativeErrInfo As String = String.Empty

            Try
                If mdChangedBackTest > [Now]() Then
                    mdChangedBackTest = [Now]()
                End If

                dTemp = mdChangedBackTest

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeErrInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrInfo, False)
            End Try

            Return dTemp
        End Get

        Set(ByVal dValue As Date)
            mdChangedBackTest = dValue
        End Set
    End Property


    ''' <summary>
    ''' Date of the last test period, kept in the profile INI's to-do section rather than in memory,
    ''' so the value survives reloads. A missing entry reads as Date.MinValue.
    ''' </summary>
    Public Property DateTestPeriod() As Date Implements _CStrategyManager.DateTestPeriod
        Get
            Const PROCEDURE As String = "DateTestPeriod.Get"
            Dim dTemp As Date
            Dim sNativeErrInfo As String = String.Empty

            Try
                dTemp = goProfileIni.LoadData(INI_SECT_TODO, INI_ITEM_DATE_TEST_PERIOD, Date.MinValue)

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeErrInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrInfo, False)
            End Try

            Return dTemp
        End Get

        Set(ByVal dValue As Date)
            ' The setter has no error wrapper, so INI write failures reach the caller.
            goProfileIni.SaveData(INI_SECT_TODO, INI_ITEM_DATE_TEST_PERIOD, dValue)
        End Set
    End Property

    ''' <summary>
    ''' Re-reads the profile INI from its source so that later LoadData calls see external edits; it
    ''' does nothing when no profile is loaded.
    ''' </summary>
    Public Sub RefreshProfile() Implements _CStrategyManager.RefreshProfile

        Const PROCEDURE As String = "RefreshProfile"
        Dim sNativeErrInfo As String = String.Empty
        Try
            If goProfileIni IsNot Nothing Then
                goProfileIni.Reload()
            End If


        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeErrInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrInfo, False)
        End Try

    End Sub

    ''' <summary>
    ''' Reports whether dynamic optimization applies for a forward-test length. Zero means no, and a
    ''' positive length means yes. A negative length defers to the profile's analysis settings and
    ''' yields True only when the backtest is floating and the forward test is longer than zero. For
    ''' example, -1 with FloatingBacktest=True and LenFT=20 gives True, and -1 with LenFT=0 gives
    ''' False.
    ''' </summary>
    Public Function HasDynamicOptimizationSetings(ByVal nForwardTest As Int32) As Boolean Implements _CStrategyManager.HasDynamicOptimizationSetings
        Const PROCEDURE As String = "HasDynamicOptimizationSetings"
        Dim sNativeErrInfo As String = String.Empty
        Dim oAnalyzeSetting As TypeAnalyzeSettings

        Try
            If nForwardTest < 0 Then
                ' Nothing and an invalid periodicity request the profile-wide analysis settings
                ' rather than those of a specific symbol or time frame.
                goProfile.GetAnalyzeSettings(Nothing, enuPeriodicity.enuPeriodInvalid, 0, oAnalyzeSetting)
                ' The empty Then branch falls through to the final Return True; only the Else
                ' branch returns False.
                If oAnalyzeSetting.bFloatingBacktest AndAlso oAnalyzeSetting.nLenFT > 0 Then
                Else
                    Return False
                End If
            ElseIf nForwardTest = 0 Then
                Return False
            Else
            End If

            Return True
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeErrInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Points the manager and all of its strategies at a results store. Both existing result
    ''' managers are disposed first. Only the main one is rebuilt, and only when goDBResults()
    ''' returns a database, keyed by this manager's unique ID. Its cache is then reset so that no
    ''' results from an earlier store are served.
    ''' </summary>
    Public Sub InitializeResultsDB(ByVal sResultsPath As String) Implements _CStrategyManager.InitializeResultsDB, IStrategy.InitializeResultsDB
        Const PROCEDURE As String = "InitializeResultsDB"
        Dim sNativeErrInfo As String = String.Empty
        Dim omStrategy As CStrategyMain

        Try
            If moResultsMgr IsNot Nothing Then moResultsMgr.Dispose()
            If moResultsMgrDSS IsNot Nothing Then moResultsMgrDSS.Dispose()

            If goDBResults() IsNot Nothing Then
                moResultsMgr = New OSDataStoreAPI.CResultsMgr(sResultsPath, msUniqueID, goDBResults())
                moResultsMgr.ResetCache()
            End If

            ' Each child strategy receives the same path, so the whole block shares one results
            ' location.
            For Each omStrategy In mcolStrategies.Values
                omStrategy.InitializeResultsDB(sResultsPath)
            Next

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeErrInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Releases the results managers and clears the fields so that a second call, or a later
    ''' InitializeResultsDB, does not dispose them again. The teardown then cascades to every child
    ''' strategy.
    ''' </summary>
    Public Sub DisposeResultsDB() Implements _CStrategyManager.DisposeResultsDB, IStrategy.DisposeResultsDB
        Const PROCEDURE As String = "DisposeResultsDB"
        Dim sNativeErrInfo As String = String.Empty
        Dim omStrategy As CStrategyMain
        Try
            If moResultsMgr IsNot Nothing Then
                moResultsMgr.Dispose()
                moResultsMgr = Nothing
            End If

            If moResultsMgrDSS IsNot Nothing Then
                moResultsMgrDSS.Dispose()
                moResultsMgrDSS = Nothing
            End If

            For Each omStrategy In mcolStrategies.Values
                omStrategy.DisposeResultsDB()
            Next

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeErrInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Concatenates the symbol arrays reported by each child strategy, in collection order, into
    ''' one trimmed array; duplicates between strategies are kept.
    ''' </summary>
    Public Function GetBlockSymbols() As String() Implements _CStrategyManager.GetBlockSymbols, IStrategy.GetBlockSymbols
        Const PROCEDURE As String = "GetBlockSymbols"
        Dim sNativeErrInfo As String = String.Empty

        Dim asSymbols() As String
        Dim asAux() As String
        Dim count As Integer
        Dim i As Integer
        Dim x As Object

        Try
            'Grab Symbol from the strategies
            'We need to arbitrarily give a max # of symbols per Strategy but should be good enough

            count = 0
            ' Upper bound Count*15 gives Count*15+1 slots; with 4 strategies there are 61 slots
            ' for symbols to be copied into.
            ReDim asSymbols(mcolStrategies.Count * 15)

            For Each x In mcolStrategies.Values
                asAux = CType(x, CStrategyMain).GetBlockSymbols
                ' Strategies that return Nothing contribute no symbols and leave the write
                ' position unchanged.
                If asAux IsNot Nothing Then
                    asAux.CopyTo(asSymbols, count)
                    count += asAux.Length
                End If
            Next

            ' Trims the buffer to the symbols actually copied; with no symbols, count-1 is -1 and
            ' VB produces an empty array rather than Nothing.
            ReDim Preserve asSymbols(count - 1)

            GetBlockSymbols = asSymbols

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeErrInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' True as soon as any child strategy analyses across multiple time frames; False when none
    ''' does, including when the collection is empty.
    ''' </summary>
    Public Function HasAnalysisAcrossMultipleTimeframes() As Boolean Implements _CStrategyManager.HasAnalysisAcrossMultipleTimeframes
        Const PROCEDURE As String = "HasAnalysisAcrossMultipleTimeframes"
        Dim sNativeErrInfo As String = String.Empty

        Try
            Dim omStrategy As CStrategyMain
            For Each omStrategy In mcolStrategies.Values
                If omStrategy.HasAnalysisAcrossMultipleTimeframes Then
                    Return True
                End If
            Next

            Return False

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeErrInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrInfo, False)
        End Try
    End Function

#End Region

#Region " CSource CModelBase Method "

    ''' <summary>
    ''' Returns the runtime type's full name, so a derived class reports its own name rather than
    ''' this one.
    ''' </summary>
    Public Overrides Function Name() As String
        Const PROCEDURE As String = "Name"
        Dim sNativeErrInfo As String = String.Empty

        Try
            Name = Me.GetType.ToString()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeErrInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Fixed short text for the block; it does not depend on the strategies held.
    ''' </summary>
    Public Overrides Function Description() As String
        Const PROCEDURE As String = "Description"
        Dim sNativeErrInfo As String = String.Empty

        Try
            Description = "Manages multiple strategies."

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeErrInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Fixed longer text for the block, independent of any state.
    ''' </summary>
    Public Overrides Function LongDescription() As String
        Const PROCEDURE As String = "LongDescription"
        Dim sNativeErrInfo As String = String.Empty

        Try
            LongDescription = "Manages multiple strategies, able to determine the best strategy."

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeErrInfo)

            'Error Pattern
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' The manager is not bound to a single instrument, so its symbol is an empty string;
    ''' per-strategy symbols come from GetBlockSymbols.
    ''' </summary>
    Public Overrides ReadOnly Property Symbol() As String
        Get
            Const PROCEDURE As String = "Symbol.Get"
            Dim sNativeErrInfo As String = String.Empty

            Try
                Symbol = ""

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeErrInfo)

                'Error Pattern
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Always 0, because time frames belong to the individual strategies and periods rather than to
    ''' the manager.
    ''' </summary>
    Public Overrides ReadOnly Property Timeframe() As Integer
        Get
            Const PROCEDURE As String = "Timeframe.Get"
            Dim sNativeErrInfo As String = String.Empty

            Try
                Timeframe = 0

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeErrInfo)

                'Error Pattern
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Always False: this block declares that it does not accept multiple connections.
    ''' </summary>
    Public Overrides ReadOnly Property AcceptsMultipleConnections() As Boolean
        Get
            Const PROCEDURE As String = "AcceptsMultipleConnections.Get"
            Dim sNativeErrInfo As String = String.Empty

            Try
                AcceptsMultipleConnections = False

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeErrInfo)

                'Error Pattern
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Always False: the manager itself produces no tracks.
    ''' </summary>
    Public Overrides ReadOnly Property HasTracks() As Boolean
        Get
            Const PROCEDURE As String = "HasTracks.Get"
            Dim sNativeErrInfo As String = String.Empty

            Try
                HasTracks = False

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeErrInfo)

                'Error Pattern
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Always False: the manager block casts no vote of its own.
    ''' </summary>
    Public Overrides ReadOnly Property HasVote() As Boolean

        Get
            Const PROCEDURE As String = "HasVote.Get"
            Dim sNativeErrInfo As String = String.Empty

            Try
                Return False

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeErrInfo)
                'Error Pattern
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrInfo, False)
            End Try
        End Get
    End Property

#End Region


End Class
