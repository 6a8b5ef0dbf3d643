' Turns a trained NN Score block stored inside a strategy file into long and short score series
' for plotting and entry filtering. ValidParameters checks, under a per-file write lock, that the
' strategy file exists and holds the block's settings section and its "_Whiddenoutput" tables.
' GetEntryFilterData obtains the block through InitNNBlock, which reuses a cached block while its
' recorded file time still matches the file and otherwise loads and caches it. The block's Int16
' output is then copied without rescaling, and Plot draws both series against a fixed 0 to 100
' band.
Imports System.Drawing
Imports System.IO
Imports System.Threading
Imports OSVotingEngine
Imports EldeLin
Imports EldeLin.TypeAnalyzeSettings
Imports OSUtility
Imports OSUtility.modAppUtils
Imports OSUtility.modUtilityMain
Imports OSUtility.modStringUtils


Public Class CIndicatorNNScore
    Inherits CIndicatorBase
    ''' <summary>
    ''' Filled by InitNNBlock from the shared cache or a fresh load; GetEntryFilterData calls
    ''' Analyze on it.
    ''' </summary>
    Private moNNBlock As OSVotingEngine.CBlockScoring


    ''' <summary>
    ''' Declares the integer NN Score ID and the string Strategy; the Single arrays hold one entry
    ''' for the ID, and the strategy name is set up through InitializeParametersString.
    ''' </summary>
    Public Sub New()
        Dim sName As String = "NN Score"
        Dim sShortName As String = "NNS"
        Dim sDescription As String = "NN Score Indicator"
        Dim aasDisplayValuesNames() As String = {"Long Score", "Short Score"}
        Dim aoDisplayColor() As System.Drawing.Color = {Color.Green, Color.Red}
        Dim aoDisplayLineStyle() As enuLineStyle = {enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid}
        Dim aiDisplayLineWidth() As Short = {1, 1}
        Dim asParametersNames() As String = New String() {"NN Score ID", "Strategy"}
        Dim aoTypes() As EldeLin.enuParamType = {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeString}
        Dim afInitialData() As Single = {0}
        Dim afParamIncrement() As Single = {0}
        Dim afParamStartValue() As Single = {5}
        Dim afParamStopValue() As Single = {0}
        Dim afParamEndValue() As Single = {5}
        Dim afParamDefaultValue() As Single = {1}
        Dim iNumParametersString As Integer = 1
        Dim asParametersNamesString() As String = {""}
        Dim aiInitialDataString() As Integer = {1}
        Dim abOptParamString() As Boolean = {False}
        Dim abDisplayParamString() As Boolean = {False}

        MyBase.SeparateArrays = True
        MyBase.InitializeIndicator(enuIndicatorType.enuIndicatorTypeCustomFilter)
        MyBase.InitializeDescription(sName, sShortName, sDescription)
        MyBase.InitializeDisplaySettings(aasDisplayValuesNames.Length, aasDisplayValuesNames, aoDisplayColor, aoDisplayLineStyle, aiDisplayLineWidth)
        MyBase.InitializeParameters(asParametersNames.Length, asParametersNames, aoTypes, afInitialData)
        MyBase.InitializeParametersString(iNumParametersString, aiInitialDataString, asParametersNamesString)
        MyBase.InitializeParameterDisplaySettings(afParamIncrement, afParamStartValue, abDisplayParamString)
        MyBase.InitializeOptimization(afParamStopValue, afParamEndValue, afParamDefaultValue, abOptParamString)
    End Sub


    ''' <summary>
    ''' Checks in order that the file exists, the ID is not negative, the settings section is
    ''' present and the trained tables exist; the first failure sets sErrorDescription and returns
    ''' False.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Dim sStrategyFilename As String = UserAppPath & "\Strategies\" & Me.masParamValueString(0) & ".ots"
        Dim dtLastSave As Date
        Dim bOK As Boolean
        Dim oNNScoreHelper As CBlockScoring
        Dim oLock As ReaderWriterLockSlim

        'Check strategy name parameter
        If FileIO.FileSystem.FileExists(sStrategyFilename) = False Then
            sErrorDescription = String.Format("Invalid Strategy name.")
            Return False
        End If

        'Check rulesID parameter
        If mafParamValue(0) < 0 Then
            sErrorDescription = String.Format("Invalid NN Score ID value.")
            Return False
        Else
            'Check strategy file have the NN Score block
            oNNScoreHelper = New CBlockScoring
            oNNScoreHelper.UniqueID = "NN Score"
            If Me.ParameterValue(0) > 0 Then
                oNNScoreHelper.UniqueID &= CInt(Me.ParameterValue(0))
            End If
            ' The INI read and database probe run under a write lock from gcolLocks keyed by the
            ' strategy path, the same collection InitNNBlock uses; waiting over 60 seconds throws.
            ' The lock is created with NoRecursion, so a thread that already holds it cannot enter
            ' it again here.
            oLock = gcolLocks.GetOrAdd(sStrategyFilename, New ReaderWriterLockSlim(LockRecursionPolicy.NoRecursion))
            If Not oLock.TryEnterWriteLock(60000) Then
                Throw New Exception("CBScore indicator - CB initialize lock timeout.")
            End If
            Try
                With New CIni(sStrategyFilename, oNNScoreHelper.UniqueID)
                    dtLastSave = .LoadData("General", "SettingsDate", #1/1/1970#)
                    .Dispose()
                End With
                ' The 1/1/1970 default comes back when the block's section has no SettingsDate, so
                ' it means the ID is absent; Finally still releases the lock on this early return.
                If dtLastSave = #1/1/1970# Then
                    sErrorDescription = String.Format("NN Score ID not found in strategy.")
                    Return False
                End If
                'Check ANN block is trained (has rules)
                With New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sStrategyFilename)
                    Try
                        .Open()
                        bOK = .TableExists(oNNScoreHelper.UniqueID & "_Whiddenoutput-L") OrElse _
                              .TableExists(oNNScoreHelper.UniqueID & "_Whiddenoutput-S")
                        .Close()
                    Finally
                        .Dispose()
                    End Try
                End With
                If Not bOK Then
                    sErrorDescription = String.Format("NN Score block not trained.")
                    Return False
                End If
            Finally
                oLock.ExitWriteLock()
            End Try
        End If

        Return True
    End Function

    ''' <summary>
    ''' Draws nothing if GetEntryFilterData fails. The band passed to both plot calls and to
    ''' autoscaling is 0 to 100 on every bar, not taken from the scores.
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
            afMinIndicator(i) = 0
            afMaxIndicator(i) = 100
        Next

        oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afLongIndicator, Me.ArrLineColor(0), Me.ArrLineColor(0), Me.ArrLineWidth(0), afMinIndicator, afMaxIndicator)
        oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afShortIndicator, Me.ArrLineColor(1), Me.ArrLineColor(1), Me.ArrLineWidth(1), afMinIndicator, afMaxIndicator)
        oPlot.PlotFullScaleAuto(afMinIndicator, afMaxIndicator)

    End Sub

    ''' <summary>
    ''' Returns False with zero-filled arrays of NumRec entries when InitNNBlock fails or Analyze
    ''' gives no long or short signals. Otherwise each Int16 score is copied as a Single, so 57
    ''' stays 57.0.
    ''' </summary>
    Public Overrides Function GetEntryFilterData(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Dim i As Integer
        Dim asignals(), ssignals() As Int16
        bSeperateArrays = True
        ReDim afLongIndicator(oDP.NumRec - 1)
        ReDim afShortIndicator(oDP.NumRec - 1)
        If Me.InitNNBlock Then
            moNNBlock.Analyze(oDP, oDP.Periodicity, oDP.Compression, 0, oDP.NumRec, False, Nothing, Nothing, Nothing, Nothing, asignals, ssignals)
        End If
        If asignals Is Nothing OrElse ssignals Is Nothing Then
            Return False
        End If

        For i = 0 To oDP.NumRec - 1
            afLongIndicator(i) = asignals(i)
            afShortIndicator(i) = ssignals(i)
        Next

        Return True
    End Function

    ''' <summary>
    ''' Parameter 0 picks the name ("NN Score", with the ID appended when above 0) and parameter 1
    ''' picks the strategy file, and the block is cached through the GASignals cache calls under
    ''' that name and strategy. Returns False only when nothing is cached and the file is missing; a
    ''' 60-second lock timeout throws.
    ''' </summary>
    Private Function InitNNBlock() As Boolean
        Dim sStrategy As String = Me.ParameterValueString(1)
        Dim sStrategyFullPath As String = UserAppPath & "\Strategies\" & sStrategy & ".ots"
        Dim bFound As Boolean = File.Exists(sStrategyFullPath)
        Dim dtStorageModifyDateCache As Date = Date.MinValue
        Dim dtStorageModifyDate As Date
        Dim sNNScoreName As String = "NN Score"
        Dim oCachedBlock As CStrategyBlockBase
        Dim oLock As ReaderWriterLockSlim

        If Me.ParameterValue(0) > 0 Then
            sNNScoreName &= CInt(Me.ParameterValue(0))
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

            'Get the cached strategy NNScore block
            oCachedBlock = goGlobals.Utility.GASignals(sNNScoreName, sStrategy, dtStorageModifyDate)

            ' When the file has disappeared, the two times are made equal so the cached block is
            ' kept.
            If oCachedBlock IsNot Nothing AndAlso bFound = False Then
                dtStorageModifyDateCache = dtStorageModifyDate
            End If

            If oCachedBlock IsNot Nothing AndAlso dtStorageModifyDateCache = dtStorageModifyDate Then
                'The block exist and mach the loaded strategy file date, use the cached block
                moNNBlock = CType(oCachedBlock, OSVotingEngine.CBlockScoring)
            Else
                If bFound = False Then
                    Return False
                End If
                'The block does not exist or does not mach the loaded strategy file date, reload it
                moNNBlock = New OSVotingEngine.CBlockScoring

                moNNBlock.UniqueID = sNNScoreName
                moNNBlock.LoadSettings(sStrategyFullPath, "", "", "")

                ' The write time read after LoadSettings becomes the cached time that later calls
                ' compare against.
                dtStorageModifyDateCache = File.GetLastWriteTime(sStrategyFullPath)

                'Add or update the block in the cache mechanism
                goGlobals.Utility.AddGASignalsToCache(sNNScoreName, sStrategy, dtStorageModifyDateCache, moNNBlock)

                EldeLin.modOTError.Log("GAValue indicator: GA Signals Block Added to cache: Strategy={0}, CachedFileTime={1}, NewFileTime={2}", _
                                      sStrategy, dtStorageModifyDate, dtStorageModifyDateCache)

            End If

        Finally
            oLock.ExitWriteLock()
        End Try

        Return True

    End Function

End Class
