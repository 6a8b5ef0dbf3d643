' Turns a trained GA Signals block stored inside a strategy file into a pair of long and short
' indicator series for plotting and entry filtering. ValidParameters checks that the named
' strategy file exists, holds a settings section for the chosen block and contains its rule
' tables. GetEntryFilterData calls InitGABlock, which takes a per-file write lock and either
' reuses a block from the shared cache or loads it from the file and caches it. It then runs the
' block's Analyze under a lock on the block and rescales the Int16 output, and Plot draws both
' series inside their per-bar minimum and maximum.
Imports System.Drawing
Imports System.IO
Imports System.Threading
Imports EldeLin
Imports EldeLin.TypeAnalyzeSettings
Imports OSUtility
Imports OSUtility.modAppUtils
Imports OSVotingEngine
Imports OSUtility.modUtilityMain

Public Class CIndicatorGAValue
    Inherits CIndicatorBase
    ''' <summary>
    ''' Set by InitGABlock to either the block held in the goGlobals.Utility cache or a freshly
    ''' loaded one, so several indicator instances can hold the same object; GetEntryFilterData
    ''' locks on it for that reason.
    ''' </summary>
    Private moGABlock As CBlockGASignals

    ''' <summary>
    ''' Declares four parameters: two enumerations whose choices come from aaiParamValues (twelve
    ''' statistics, four calculation modes), the integer GA Signals ID and the string Strategy. The
    ''' Single arrays carry three entries, one per non-string parameter.
    ''' </summary>
    Public Sub New()
        Dim sName = "GA Value"
        Dim sShortName = "GAV"
        Dim sDescription = "GA Value Indicator"
        Dim aasDisplayValuesNames = {"Long Value", "Short Value"}
        Dim aoDisplayColor = {Color.Green, Color.Red}
        Dim aoDisplayLineStyle = {enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid}
        Dim aiDisplayLineWidth = {CShort(1), CShort(1)}
        Dim iNumParameters = 4
        Dim asParametersNames = {"Statistic", "Calculation", "GA Signals ID", "Strategy"}
        Dim aoTypes = {enuParamType.enuParamTypeEnum, enuParamType.enuParamTypeEnum, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeString}
        Dim afInitialData() As Single = {0, 0, 0}
        Dim afParamIncrement() As Single = {0, 1, 0}
        Dim afParamStartValue() As Single = {11, 10, 5}
        Dim afParamStopValue() As Single = {0, 1, 0}
        Dim afParamEndValue() As Single = {11, 10, 5}
        Dim afParamDefaultValue() As Single = {1, 1, 1}
        Dim iNumParametersString As Integer = 1
        Dim asParametersNamesString = {""}
        Dim aiInitialDataString = {3}
        Dim abOptParamString = {False, False, False}
        Dim abDisplayParamString = {False, False, False}

        Dim aiParamDecimalPlaces() As Integer = {12, 4, 0, 0}

        Dim aaiParamValues(2)() As Integer

        aaiParamValues(0) = New Integer() {0, 1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11}
        aaiParamValues(1) = New Integer() {0, 1, 2, 3}
        aaiParamValues(2) = New Integer() {0, 0, 0}

        Dim aasParamValuesNames(2)() As String

        aasParamValuesNames(0) = New String() {"0 - Fitness", _
                                               "1 - Profit per Trade", _
                                               "2 - APR", _
                                               "3 - Hit Rate", _
                                               "4 - Signal To Noise Ratio", _
                                               "5 - Signal vs. Wilders Risk", _
                                               "6 - Profit vs. Excursion", _
                                               "7 - Bars in Trade", _
                                               "8 - Active Genes", _
                                               "9 - Hits", _
                                               "10 - Standard Deviation", _
                                               "11 - Rule ID"}
        aasParamValuesNames(1) = New String() {"0 - Average", "1 - Median", "2 - Highest", "3 - Lowest"}
        aasParamValuesNames(2) = New String() {"", "", ""}

        ' Long and short values are kept in separate arrays, and GetEntryFilterData reports the
        ' same through bSeperateArrays.
        MyBase.SeparateArrays = True
        MyBase.InitializeIndicator(enuIndicatorType.enuIndicatorTypeCustomFilter)
        MyBase.InitializeDescription(sName, sShortName, sDescription)
        MyBase.InitializeDisplaySettings(aasDisplayValuesNames.Length, aasDisplayValuesNames, aoDisplayColor, aoDisplayLineStyle, aiDisplayLineWidth)
        MyBase.InitializeParameters(iNumParameters, asParametersNames, aoTypes, afInitialData)
        MyBase.InitializeParametersString(iNumParametersString, aiInitialDataString, asParametersNamesString)
        MyBase.InitializeParameterDisplaySettings(afParamIncrement, afParamStartValue, abDisplayParamString, aiParamDecimalPlaces, aaiParamValues, aasParamValuesNames)
        MyBase.InitializeOptimization(afParamStopValue, afParamEndValue, afParamDefaultValue, abOptParamString)
    End Sub

    ''' <summary>
    ''' Runs the checks in order and stops at the first failure, with the reason in
    ''' sErrorDescription: the file must exist, the ID must not be negative, and the file must hold
    ''' both a settings section and a rule table for the block.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Dim bOK As Boolean
        Dim dtLastSave As Date
        Dim sStrategyFilename As String = UserAppPath & "\Strategies\" & Me.masParamValueString(0) & ".ots"
        Dim oGASignalsHelper As CBlockGASignals

        'Check strategy name parameter
        If FileIO.FileSystem.FileExists(sStrategyFilename) = False Then
            sErrorDescription = String.Format("Invalid Strategy name.")
            Return False
        End If

        'Check rulesID parameter
        If mafParamValue(2) < 0 Then
            sErrorDescription = String.Format("Invalid GA Signals ID value.")
            Return False
        Else
            'Check strategy file have the GA Signals block
            oGASignalsHelper = New CBlockGASignals
            ' ID 0 gives the plain name and any other ID is appended, so ID 2 gives "GA Signals2";
            ' InitGABlock builds the name the same way.
            oGASignalsHelper.UniqueID = "GA Signals"
            If Me.ParameterValue(2) > 0 Then
                oGASignalsHelper.UniqueID &= CInt(Me.ParameterValue(2))
            End If
            With New CIni(sStrategyFilename, oGASignalsHelper.UniqueID)
                ' The 1/1/1970 default doubles as a not-found marker: when the section has no
                ' SettingsDate the default comes back and the block counts as absent.
                dtLastSave = .LoadData("General", "SettingsDate", #1/1/1970#)
                .Dispose()
            End With
            If dtLastSave = #1/1/1970# Then
                sErrorDescription = String.Format("GA Signals ID not found in strategy.")
                Return False
            End If
            'Check GA-Signals block is trained (has rules)
            With New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sStrategyFilename)
                Try
                    .Open()
                    bOK = .TableExists(oGASignalsHelper.UniqueID & "_Rules-L") OrElse _
                          .TableExists(oGASignalsHelper.UniqueID & "_Rules-S")
                    .Close()
                Finally
                    .Dispose()
                End Try
            End With
            If Not bOK Then
                sErrorDescription = String.Format("GA Signals block not trained.")
                Return False
            End If

        End If

        Return True

    End Function

    ''' <summary>
    ''' Draws nothing if GetEntryFilterData fails. Per bar the lower and higher of the two values
    ''' form the band given to both plot calls and to autoscaling, e.g. long 3.5 and short -1.2 give
    ''' min -1.2 and max 3.5.
    ''' </summary>
    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        Dim afLongIndicator(oDP.NumRec - 1) As Single
        Dim afShortIndicator(oDP.NumRec - 1) As Single
        Dim afMinIndicator(oDP.NumRec - 1) As Single
        Dim afMaxIndicator(oDP.NumRec - 1) As Single
        Dim bSeperateArrays As Boolean
        Dim i As Integer

        If Not GetEntryFilterData(oDP, oIndicators, afLongIndicator, afShortIndicator, bSeperateArrays) Then
            Exit Sub
        End If

        For i = 0 To oDP.NumRec - 1
            afMinIndicator(i) = Math.Min(afLongIndicator(i), afShortIndicator(i))
            afMaxIndicator(i) = Math.Max(afLongIndicator(i), afShortIndicator(i))
        Next

        oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afLongIndicator, Me.ArrLineColor(0), Me.ArrLineColor(0), Me.ArrLineWidth(0), afMinIndicator, afMaxIndicator)
        oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afShortIndicator, Me.ArrLineColor(1), Me.ArrLineColor(1), Me.ArrLineWidth(1), afMinIndicator, afMaxIndicator)
        oPlot.PlotFullScaleAuto(afMinIndicator, afMaxIndicator)

    End Sub

    ''' <summary>
    ''' Returns False with zero-filled arrays of NumRec entries when InitGABlock fails or Analyze
    ''' yields no long or short signals; a lock timeout inside InitGABlock propagates as an
    ''' exception.
    ''' </summary>
    Public Overrides Function GetEntryFilterData(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Dim i, n As Integer
        Dim asignals(), ssignals() As Int16
        bSeperateArrays = True
        ReDim afLongIndicator(oDP.NumRec - 1)
        ReDim afShortIndicator(oDP.NumRec - 1)

        If Me.InitGABlock() Then
            ' Statistic and Calculation are set on a possibly shared block, so holding the lock
            ' from the assignments through Analyze keeps another caller from switching them before
            ' this analysis runs.
            SyncLock moGABlock
                moGABlock.Statistic = CInt(Me.ParameterValue(0))
                moGABlock.Calculation = CInt(Me.ParameterValue(1))
                moGABlock.Analyze(oDP, oDP.Periodicity, oDP.Compression, 0, oDP.NumRec, False, Nothing, Nothing, Nothing, Nothing, asignals, ssignals)
            End SyncLock
        End If
        If asignals Is Nothing OrElse ssignals Is Nothing Then
            Return False
        End If
        ' The Int16 values are divided by 10 to the power n for the chosen statistic: APR has n =
        ' 2, so 1234 becomes 12.34; SignalNoise has n = 5, so 1234 becomes 0.01234; any statistic
        ' not listed gets n = 0 and is used unchanged.
        Select Case CInt(Me.ParameterValue(0))
            Case modTypes.enuGASignalsStatistic.Average, modTypes.enuGASignalsStatistic.Median, modTypes.enuGASignalsStatistic.MinimumInTrade, modTypes.enuGASignalsStatistic.MaximumInTrade, modTypes.enuGASignalsStatistic.APR, modTypes.enuGASignalsStatistic.ProfitPerTrade
                n = 2
            Case modTypes.enuGASignalsStatistic.StandardDeviation
                n = 3
            Case modTypes.enuGASignalsStatistic.SignalNoise, modTypes.enuGASignalsStatistic.SignalVsWildersRisk
                n = 5
            Case Else
                n = 0
        End Select
        For i = 0 To oDP.NumRec - 1
            afLongIndicator(i) = asignals(i) / Math.Pow(10, n)
            afShortIndicator(i) = ssignals(i) / Math.Pow(10, n)
        Next

        Return True
    End Function

    ''' <summary>
    ''' Returns False only when no block is cached and the strategy file is missing. A write lock
    ''' per strategy path from gcolLocks serialises loading and throws after 60 seconds. A cached
    ''' block is reused when its recorded file time equals the file's current write time or when the
    ''' file no longer exists; otherwise it is reloaded and stored back in the cache.
    ''' </summary>
    Private Function InitGABlock() As Boolean
        Dim sStrategy As String = Me.ParameterValueString(3)
        Dim sStrategyFullPath As String = UserAppPath & "\Strategies\" & sStrategy & ".ots"
        Dim bFound As Boolean = File.Exists(sStrategyFullPath)
        Dim dtStorageModifyDateCache As Date = Date.MinValue
        Dim dtStorageModifyDate As Date
        Dim sGASignalsName As String = "GA Signals"
        Dim oCachedBlock As CStrategyBlockBase
        Dim oLock As ReaderWriterLockSlim

        If Me.ParameterValue(2) > 0 Then
            sGASignalsName &= CInt(Me.ParameterValue(2))
        End If

        oLock = gcolLocks.GetOrAdd(sStrategyFullPath, New ReaderWriterLockSlim(LockRecursionPolicy.NoRecursion))
        If Not oLock.TryEnterWriteLock(60000) Then
            Throw New Exception("GAValue indicator - GA initialize lock timeout.")
        End If

        Try

            'Get the current strategy file date
            If bFound Then
                dtStorageModifyDateCache = File.GetLastWriteTime(sStrategyFullPath)
            End If

            'Get the cached strategy GA Signals block
            oCachedBlock = goGlobals.Utility.GASignals(sGASignalsName, sStrategy, dtStorageModifyDate)

            ' With the file gone, the cached time is copied over so the comparison below matches
            ' and the cached block stays in use.
            If oCachedBlock IsNot Nothing AndAlso bFound = False Then
                dtStorageModifyDateCache = dtStorageModifyDate
            End If

            ' Example: if the cache recorded 10:00 and the file was last written at 10:05, the
            ' times differ and the block is reloaded; with equal times the cached object is reused
            ' as is.
            If oCachedBlock IsNot Nothing AndAlso dtStorageModifyDateCache = dtStorageModifyDate Then
                'The block exist and mach the loaded strategy file date, use the cached block
                moGABlock = CType(oCachedBlock, CBlockGASignals)
            Else
                If bFound = False Then
                    ' Returning inside Try still runs Finally, so the write lock is released on
                    ' this path too.
                    Return False
                End If
                'The block does not exist or does not mach the loaded strategy file date, reload it
                moGABlock = New CBlockGASignals

                moGABlock.UniqueID = sGASignalsName
                moGABlock.LoadSettings(sStrategyFullPath, "", "", "")

                ' The write time is read again after LoadSettings, and that value is stored with
                ' the cache entry for the next comparison.
                dtStorageModifyDateCache = File.GetLastWriteTime(sStrategyFullPath)

                'Add or update the block in the cache mechanism
                goGlobals.Utility.AddGASignalsToCache(sGASignalsName, sStrategy, dtStorageModifyDateCache, moGABlock)

                EldeLin.modOTError.Log("GAValue indicator: GA Signals Block Added to cache: Strategy={0}, CachedFileTime={1}, NewFileTime={2}", _
                                      sStrategy, dtStorageModifyDate, dtStorageModifyDateCache)

            End If

        Finally
            oLock.ExitWriteLock()
        End Try

        Return True

    End Function

End Class
