''' <summary>
''' Charts a consensus block's long and short scores for each record as two lines on a fixed 0–100
''' scale. The constructor registers two display lines and two parameters: an integer ID from 0 to
''' 5, hidden from optimization, and a strategy name. ValidParameters checks three things: the
''' strategy file exists, the block's section has a SettingsDate, and a long or short matrix table
''' is present. Plot calls GetEntryFilterData, which calls InitBlock to reuse or load the block into
''' moCBBlock before Analyze fills the score arrays. InitBlock loads settings while holding a write
''' lock taken from gcolLocks for that file.
''' </summary>
Public Class CIndicatorCBScore
    Inherits EldeLin.CIndicatorBase

    ''' <summary>
    ''' Reassigned by every successful InitBlock call, either from the StrategyBlock already held by
    ''' the base class or from a freshly loaded block; GetEntryFilterData only uses it after
    ''' InitBlock returns True.
    ''' </summary>
    Private moCBBlock As OSVotingEngine.CBlockConsensus

    Public Sub New()
        Const sUniqueName As String = "CB Score Indicator"

        Dim sName As String

        sName = "CB Score"

        Dim asParam() As String = {"Long Score", "Short Score"}
        Dim alParamColor() As System.Drawing.Color = {Drawing.Color.Green, Drawing.Color.Red}
        Dim alParamStyle() As EldeLin.enuLineStyle = {EldeLin.enuLineStyle.enuLineStyleSolid, EldeLin.enuLineStyle.enuLineStyleSolid}
        Dim anParamWidth() As Short = {1, 1}

        '------------------------
        'General user parameters
        '------------------------
        '{ParamName, ParamType, Value}
        Dim sParamNameGeneralGUI() As String = {"Consensus ID", "Strategy"}
        Dim aenuParamTypeGeneralGUI() As EldeLin.enuParamType = {EldeLin.enuParamType.enuParamTypeInteger, EldeLin.enuParamType.enuParamTypeString}
        ' Only one numeric default is given, for the ID; an ID of 0 means the block is named plain
        ' "Consensus".
        Dim afParamValueGeneralGUI() As Single = {0}

        Dim afParamMinGeneralGui() As Single = {0}
        Dim afParamMaxGeneralGui() As Single = {5}
        Dim afParamStepGeneralGui() As Single = {1}

        ' Maps string slot 0 to parameter index 1, which is why ValidParameters reads
        ' masParamValueString(0) while InitBlock reads ParameterValueString(1) for the same
        ' strategy name.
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
        Me.InitializeDescription(sName, "CBS", sUniqueName)
        Me.InitializeDisplaySettings(2, asParam, alParamColor, alParamStyle, anParamWidth)
        Me.InitializeParameters(sParamNameGeneralGUI.Length, sParamNameGeneralGUI, aenuParamTypeGeneralGUI, afParamValueGeneralGUI)
        Me.InitializeParametersString(anParamIndexNumGeneralGUI.Length, anParamIndexNumGeneralGUI, asParamValueStrGeneralGUI)
        Me.InitializeParameterDisplaySettings(afParamIncrementGeneralGui, afParamIncrementAdvancedGui, abParamVisibleAdvancedGui)
        Me.InitializeOptimization(afParamMinGeneralGui, afParamMaxGeneralGui, afParamStepGeneralGui, abParamVisibleOptGui)

    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Dim sStrategyFileName As String
        Dim dSettingsDate As Date
        Dim bDoesConsensusExistsInFile As Boolean
        Dim oCBDoc As OSVotingEngine.CBlockConsensus
        Dim oDBCB As OSUtility.CADOConnection
        Dim oIni As OSUtility.CIni

        ' The strategy name has no path or extension; for example "Trend" resolves to the
        ' Strategies folder under the user app path as Trend.ots.
        sStrategyFileName = OSUtility.modAppUtils.UserAppPath & "\Strategies\" & Me.masParamValueString(0) & ".ots"

        If Not FileIO.FileSystem.FileExists(sStrategyFileName) Then
            sErrorDescription = String.Format("Invalid Strategy name.")
            Return False
        End If

        ' Negative IDs are rejected; 0 gives "Consensus" and, for example, 3 gives "Consensus3",
        ' the same naming InitBlock uses, so both must stay in step.
        If Me.mafParamValue(0) < 0 Then
            sErrorDescription = String.Format("Invalid Consensus ID value.")
            Return False
        End If

        oCBDoc = New OSVotingEngine.CBlockConsensus
        oCBDoc.UniqueID = "Consensus"
        If Me.ParameterValue(0) > 0 Then
            oCBDoc.UniqueID &= CInt(Me.ParameterValue(0))
        End If

        oIni = New OSUtility.CIni(sStrategyFileName, oCBDoc.UniqueID)
        ' The 1970 date is a sentinel default, so getting it back means the block's section has no
        ' SettingsDate.
        dSettingsDate = oIni.LoadData("General", "SettingsDate", #1/1/1970#)
        oIni.Dispose()

        If dSettingsDate = #1/1/1970# Then
            sErrorDescription = String.Format("Consensus ID not found in strategy.")
            Return False
        End If

        ' The .ots file is opened as a Jet 4.0 database with Share Deny None, so this check does
        ' not block other readers of the same file.
        oDBCB = New OSUtility.CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";" & _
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
            oDBCB.Open()

            ' The block counts as trained if either direction's table exists, for example
            ' "Consensus3_Matrix-L" alone is enough.
            bDoesConsensusExistsInFile = (oDBCB.TableExists(oCBDoc.UniqueID & "_Matrix-L") OrElse oDBCB.TableExists(oCBDoc.UniqueID & "_Matrix-S"))

            oDBCB.Close()
        Finally
            ' Disposal sits in Finally so the connection is released even when Open or TableExists
            ' throws; the exception itself still propagates to the caller.
            oDBCB.Dispose()
        End Try

        If Not bDoesConsensusExistsInFile Then
            sErrorDescription = String.Format("Consensus block not trained.")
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
            ' When no scores are available nothing is plotted, and the chart is left unchanged.
            Exit Sub
        End If

        '** Set the min and max values to the range you know or to calculated values (like min and max, if you use it)
        For lRecord = 0 To oDP.NumRec - 1
            ' The scale is fixed rather than derived from the data, so every record spans 0 to
            ' 100.
            afMin(lRecord) = 0
            afMax(lRecord) = 100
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

        ' This indicator always reports separate long and short arrays, so the partial-fill case
        ' described in Plot does not arise here.
        bSeperateArrays = True
        '** Reserve arrays (with min and max for each record)
        ReDim afLongIndicator(oDP.NumRec - 1)
        ReDim afShortIndicator(oDP.NumRec - 1)

        If InitBlock() Then
            ' Analyze runs over the full range from record 0 for NumRec records with blank
            ' settings; the scores come back through the last two arguments.
            moCBBlock.Analyze(oDP, oDP.Periodicity, oDP.Compression, 0, oDP.NumRec, False, tBlankAnalyze, Nothing, Nothing, Nothing, anLongScore, anShortScore)
        End If

        ' If InitBlock returned False because the strategy file is missing, both score arrays are
        ' still Nothing and the call fails here.
        If anLongScore Is Nothing OrElse anShortScore Is Nothing Then
            Return False
        End If

        '*************************************************
        ' Copy result data to custom output arrays
        '*************************************************

        For lRecord = 0 To oDP.NumRec - 1
            ' Short scores are widened to Single; the loop expects each score array to hold at
            ' least NumRec entries.
            afLongIndicator(lRecord) = anLongScore(lRecord)
            afShortIndicator(lRecord) = anShortScore(lRecord)
        Next

        Return True

    End Function

    Private Function InitBlock() As Boolean
        Dim sStrategyFileName As String
        Dim sStrategyFileNameWithoutPath As String
        Dim sBlockUniqueName As String
        Dim olock As System.Threading.ReaderWriterLockSlim

        ' The bare strategy name is also what gets compared with StrategyName to decide whether
        ' the held block can be reused.
        sStrategyFileNameWithoutPath = Me.ParameterValueString(1)
        sStrategyFileName = OSUtility.modAppUtils.UserAppPath & "\Strategies\" & sStrategyFileNameWithoutPath & ".ots"
        If Not System.IO.File.Exists(sStrategyFileName) Then
            Return False
        End If
        sBlockUniqueName = "Consensus"
        If Me.ParameterValue(0) > 0 Then
            sBlockUniqueName &= CInt(Me.ParameterValue(0))
        End If

        ' The held block is reused only when both the strategy name and the block ID match,
        ' ignoring case; changing either parameter forces a reload from disk.
        If Me.StrategyBlock IsNot Nothing AndAlso String.Compare(Me.StrategyName, sStrategyFileNameWithoutPath, True) = 0 AndAlso String.Compare(Me.StrategyBlock.UniqueID, sBlockUniqueName, True) = 0 Then
            moCBBlock = CType(Me.StrategyBlock, OSVotingEngine.CBlockConsensus)
            Return True
        End If

        ' One lock per full file path is shared through gcolLocks, so different indicator
        ' instances loading the same strategy file take turns.
        olock = gcolLocks.GetOrAdd(sStrategyFileName, New System.Threading.ReaderWriterLockSlim(Threading.LockRecursionPolicy.NoRecursion))
        ' Waits up to 60000 ms and then throws instead of returning False, so a stuck loader
        ' surfaces as an exception.
        If Not olock.TryEnterWriteLock(60000) Then
            Throw New Exception("CBScore indicator - CB initialize lock timeout.")
        End If
        Try
            moCBBlock = New OSVotingEngine.CBlockConsensus
            moCBBlock.UniqueID = sBlockUniqueName
            moCBBlock.LoadSettings(sStrategyFileName, "", "", "")
            ' Saving the block and name on the base class lets the next call take the reuse path
            ' above without locking or reading the file.
            Me.StrategyBlock = moCBBlock
            Me.StrategyName = sStrategyFileNameWithoutPath
        Finally
            ' Releasing in Finally keeps a failed LoadSettings from leaving the file's lock held
            ' and timing out every later load.
            olock.ExitWriteLock()
        End Try
        Return True
    End Function


End Class
