''' <summary>
''' Same checks and histogram layout as the consensus indicator, but for a GA signals block; loaded
''' blocks go into an application-wide cache that is refreshed when the strategy file's write time
''' changes.
''' </summary>
Public Class CIndicatorGARules
    Inherits EldeLin.CIndicatorBase

    ''' <summary>
    ''' Holds either a block taken from the shared cache or one loaded here and added to it.
    ''' </summary>
    Private moGABlock As OSVotingEngine.CBlockGASignals

    Public Sub New()
        Const sUniqueName As String = "GA Rules Indicator"

        Dim sName As String

        sName = "GA Rules"

        Dim asParam() As String = {"Long Rules", "Short Rules"}
        Dim alParamColor() As System.Drawing.Color = {Drawing.Color.Green, Drawing.Color.Red}
        Dim alParamStyle() As EldeLin.enuLineStyle = {EldeLin.enuLineStyle.enuLineStyleSolid, EldeLin.enuLineStyle.enuLineStyleSolid}
        Dim anParamWidth() As Short = {1, 1}

        '------------------------
        'General user parameters
        '------------------------
        '{ParamName, ParamType, Value}
        Dim sParamNameGeneralGUI() As String = {"GA Signals ID", "Strategy"}
        Dim aenuParamTypeGeneralGUI() As EldeLin.enuParamType = {EldeLin.enuParamType.enuParamTypeInteger, EldeLin.enuParamType.enuParamTypeString}
        Dim afParamValueGeneralGUI() As Single = {0}

        Dim afParamMinGeneralGui() As Single = {0}
        Dim afParamMaxGeneralGui() As Single = {5}
        Dim afParamStepGeneralGui() As Single = {1}

        Dim anParamIndexNumGeneralGUI() As Integer = {1}
        Dim asParamValueStrGeneralGUI() As String = {""}

        '----------------------
        'Advanced user parameters
        '----------------------
        Dim afParamIncrementGeneralGui() As Single = {0}

        Dim afParamIncrementAdvancedGui() As Single = {5}

        Dim abParamVisibleAdvancedGui() As Boolean = {False}  'false will override the default value and make it invisible
        Dim abParamVisibleOptGui() As Boolean = {False}  'Do NOT make the internal parameters available for optimization

        Me.SeparateArrays = True
        Me.InitializeIndicator(EldeLin.enuIndicatorType.enuIndicatorTypeZeroBased)
        Me.InitializeDescription(sName, "GAR", sUniqueName)
        Me.InitializeDisplaySettings(2, asParam, alParamColor, alParamStyle, anParamWidth)
        Me.InitializeParameters(sParamNameGeneralGUI.Length, sParamNameGeneralGUI, aenuParamTypeGeneralGUI, afParamValueGeneralGUI)
        Me.InitializeParametersString(anParamIndexNumGeneralGUI.Length, anParamIndexNumGeneralGUI, asParamValueStrGeneralGUI)
        Me.InitializeParameterDisplaySettings(afParamIncrementGeneralGui, afParamIncrementAdvancedGui, abParamVisibleAdvancedGui)
        Me.InitializeOptimization(afParamMinGeneralGui, afParamMaxGeneralGui, afParamStepGeneralGui, abParamVisibleOptGui)

    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Dim sStrategyFileName As String
        Dim dSettingsDate As Date
        Dim bDoesGASignalsExistsInFile As Boolean
        Dim oGADoc As OSVotingEngine.CBlockGASignals
        Dim oDBGA As OSUtility.CADOConnection
        Dim oIni As OSUtility.CIni

        sStrategyFileName = OSUtility.modAppUtils.UserAppPath & "\Strategies\" & Me.masParamValueString(0) & ".ots"

        If Not FileIO.FileSystem.FileExists(sStrategyFileName) Then
            sErrorDescription = String.Format("Invalid Strategy name.")
            Return False
        End If

        If Me.mafParamValue(0) < 0 Then
            sErrorDescription = String.Format("Invalid GA Signals ID value.")
            Return False
        End If

        oGADoc = New OSVotingEngine.CBlockGASignals
        ' ID 0 gives the plain name "GA Signals"; ID 3 gives "GA Signals3".
        oGADoc.UniqueID = "GA Signals"
        If Me.ParameterValue(0) > 0 Then
            oGADoc.UniqueID &= CInt(Me.ParameterValue(0))
        End If

        oIni = New OSUtility.CIni(sStrategyFileName, oGADoc.UniqueID)
        ' 1/1/1970 is the "not found" sentinel; a stored date equal to it also fails.
        dSettingsDate = oIni.LoadData("General", "SettingsDate", #1/1/1970#)
        oIni.Dispose()

        If dSettingsDate = #1/1/1970# Then
            sErrorDescription = String.Format("GA Signals ID not found in strategy.")
            Return False
        End If

        oDBGA = New OSUtility.CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";" & _
                                    "Jet OLEDB:Engine Type=5;" & _
                                    "Jet OLEDB:Compact Without Replica Repair=False;" & _
                                    "Jet OLEDB:Create System Database=False;" & _
                                    "Jet OLEDB:Database Locking Mode=1;" & _
                                    "Jet OLEDB:Don't Copy Locale on Compact=False;" & _
                                    "Jet OLEDB:Encrypt Database=False;" & _
                                    "Jet OLEDB:Global Bulk Transactions=1;" & _
                                    "Jet OLEDB:Global Partial Bulk Ops=2;" & _
                                    "Jet OLEDB:Registry Path=;" & _
                                    "Jet OLEDB:SFP=False;" & _
                                    "Jet OLEDB:System database=;" & _
                                    "Extended Properties=;" & _
                                    "Mode=Share Deny None;" & _
                                    "Persist Security Info=False;" & _
                                    "Data Source=" & sStrategyFileName)

        Try
            oDBGA.Open()

            ' Either "_Rules-L" or "_Rules-S" is enough to count as trained.
            bDoesGASignalsExistsInFile = (oDBGA.TableExists(oGADoc.UniqueID & "_Rules-L") OrElse oDBGA.TableExists(oGADoc.UniqueID & "_Rules-S"))

            oDBGA.Close()
        Finally
            oDBGA.Dispose()
        End Try

        If Not bDoesGASignalsExistsInFile Then
            sErrorDescription = String.Format("GA Signals block not trained.")
            Return False
        End If


        Return True
    End Function

    Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotExBase, ByVal oSignals As EldeLin.CVoteLineBase)
        Dim afLongIndicator() As Single
        Dim afShortIndicator() As Single
        Dim afMin() As Single
        Dim afMax() As Single
        Dim bSeperateArrays As Boolean
        Dim lRecord As Integer

        '** Reserve arrays (with min and max for each record)
        ReDim afMin(oDP.NumRec - 1)
        ReDim afMax(oDP.NumRec - 1)
        ReDim afLongIndicator(oDP.NumRec - 1)
        ReDim afShortIndicator(oDP.NumRec - 1)

        '**   Get the indicator data: Normally the length of the long and short arrays
        '       will be the same as the data. However, if force unseperate (bSeperateArrays = 
        '       False) setting is used, then the last variable that the arrays are set to
        '       will return a value for each record, but the other will return countBars+1.
        '       In other words the return data arrays () are not fully set.
        If Not GetEntryFilterData(oDP, oIndicators, afLongIndicator, afShortIndicator, bSeperateArrays) Then
            Exit Sub
        End If

        '** Set the min and max values to the range you know or to calculated values (like min and max, if you use it)
        For lRecord = 0 To oDP.NumRec - 1
            afMin(lRecord) = 0
            ' The top of each bar's scale is the larger of the two values, e.g. long 3 and short 5
            ' give 5; when both are 0, min and max are both 0.
            afMax(lRecord) = Math.Max(afLongIndicator(lRecord), afShortIndicator(lRecord))
        Next lRecord

        '** Indicator chart line
        Call oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afLongIndicator, Me.ArrLineColor(0), Me.ArrLineColor(0), Me.ArrLineWidth(0), afMin, afMax)
        Call oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afShortIndicator, Me.ArrLineColor(1), Me.ArrLineColor(1), Me.ArrLineWidth(1), afMin, afMax)
        Call oPlot.PlotFullScaleAuto(afMin, afMax)
    End Sub

    Public Overrides Function GetEntryFilterData(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Dim anLongScore() As Short = Nothing
        Dim anShortScore() As Short = Nothing
        Dim lRecord As Integer
        Dim tBlankAnalyze As EldeLin.TypeAnalyzeSettings

        bSeperateArrays = True
        '** Reserve arrays (with min and max for each record)
        ReDim afLongIndicator(oDP.NumRec - 1)
        ReDim afShortIndicator(oDP.NumRec - 1)

        If InitGABlock() Then
            ' Runs only after InitGABlock succeeds; otherwise both score arrays stay Nothing.
            SyncLock moGABlock
                moGABlock.Statistic = -1
                moGABlock.Analyze(oDP, oDP.Periodicity, oDP.Compression, 0, oDP.NumRec, False, tBlankAnalyze, Nothing, Nothing, Nothing, anLongScore, anShortScore)
            End SyncLock
        End If

        If anLongScore Is Nothing OrElse anShortScore Is Nothing Then
            Return False
        End If

        '*************************************************
        ' Copy result data to custom output arrays
        '*************************************************

        For lRecord = 0 To oDP.NumRec - 1
            ' Analyze must return at least NumRec entries per side, or this copy throws.
            afLongIndicator(lRecord) = anLongScore(lRecord)
            afShortIndicator(lRecord) = anShortScore(lRecord)
        Next

        Return True

    End Function

    ''' <summary>
    ''' Looks up, and if needed loads, the GA block while holding the write lock for the file, so
    ''' two indicators never load the same file at once.
    ''' </summary>
    Private Function InitGABlock() As Boolean
        Dim sStrategyFileName As String
        Dim sStrategyFileNameWithoutPath As String
        Dim sBlockUniqueName As String
        Dim dModifiedDate As Date
        Dim dCacheModifiedDate As Date
        Dim oBlock As EldeLin.CStrategyBlockBase
        Dim olock As System.Threading.ReaderWriterLockSlim

        sStrategyFileNameWithoutPath = Me.ParameterValueString(1)
        sStrategyFileName = OSUtility.modAppUtils.UserAppPath & "\Strategies\" & sStrategyFileNameWithoutPath & ".ots"
        If Not System.IO.File.Exists(sStrategyFileName) Then
            Return False
        End If
        sBlockUniqueName = "GA Signals"
        If Me.ParameterValue(0) > 0 Then
            sBlockUniqueName &= CInt(Me.ParameterValue(0))
        End If

        ' The lock is keyed by full path, so it is shared with the consensus indicator when both
        ' read the same file.
        olock = gcolLocks.GetOrAdd(sStrategyFileName, New System.Threading.ReaderWriterLockSlim(Threading.LockRecursionPolicy.NoRecursion))
        ' Timeout is 60000 ms (60 s); on timeout the method throws instead of returning False.
        If Not olock.TryEnterWriteLock(60000) Then
            Throw New Exception("GARules indicator - GA initialize lock timeout.")
        End If
        Try
            ' The write time is read before the cache lookup, so a file saved after caching has a
            ' different time and forces a reload.
            dModifiedDate = System.IO.File.GetLastWriteTime(sStrategyFileName)
            ' The staleness test depends on GASignals reporting the cached entry's write time
            ' through dCacheModifiedDate.
            oBlock = OSUtility.modUtilityMain.goGlobals.Utility.GASignals(sBlockUniqueName, sStrategyFileNameWithoutPath, dCacheModifiedDate)
            If oBlock Is Nothing OrElse dModifiedDate <> dCacheModifiedDate Then
                moGABlock = New OSVotingEngine.CBlockGASignals
                moGABlock.UniqueID = sBlockUniqueName
                moGABlock.LoadSettings(sStrategyFileName, "", "", "")

                ' Read again after loading, so the cache entry carries the file time taken when
                ' the load finished.
                dModifiedDate = System.IO.File.GetLastWriteTime(sStrategyFileName)
                'NOTE: This is added into cache Assemby Domain here because each indicator lib will have it own cache.
                'So, when this indicator sub class is destructed it will also loose all its cache these blocks,
                'which is not good. So, by adding them to the assebly domain static cache it will save time instead
                'of reloading the block from disk everytime the BCB class is destructed and constructed each analysis. 
                OSUtility.modUtilityMain.goGlobals.Utility.AddGASignalsToCache(sBlockUniqueName, sStrategyFileNameWithoutPath, dModifiedDate, moGABlock)
                ' Logs the old cached time and the new time, making each reload traceable.
                EldeLin.modOTError.Log("GARule indicator: GA Signals Block Added to cache: Strategy={0}, CachedFileTime={1}, NewFileTime={2}", sStrategyFileNameWithoutPath, dCacheModifiedDate, dModifiedDate)
            Else
                moGABlock = CType(oBlock, OSVotingEngine.CBlockGASignals)
            End If
        Finally
            ' Released even when LoadSettings or the cache call throws.
            olock.ExitWriteLock()
        End Try
        Return True
    End Function


End Class
