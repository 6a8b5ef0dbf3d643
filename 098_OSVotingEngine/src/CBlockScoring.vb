' Scores a strategy's signal bars with a long and a short neural network and stores everything in
' the strategy's Jet database, using tables named by the block's unique ID plus a suffix and an
' INI section keyed by that same ID. LoadSettings upgrades the stored schema, loads the input and
' parameter tables and the settings, and then builds matNN, the flat array of trained networks.
' Training runs through the Analyze passes in order: initialize collection, collect samples into
' the _Data-L and _Data-S tables, train per symbol, then finalize with Train and
' PerformFinalTasks. Scoring runs Score, which uploads inputs, lets AssignScore run the matching
' network per bar, and applies the cutoffs to emit signals, with results cached per symbol and
' timeframe. msUniqueID and msStrategyPath are shared by nearly every method to name tables and
' files, so SetBlocks swaps them only for a while and restores them in Finally.
Imports EldeLin
Imports OSUtility
Imports OSUtility.modUtility
Imports MiviVio
Imports OSGraphs
Imports OSStops
Imports OSVBA
Imports OSNeuralNetworkSolver
Imports System.Runtime.Serialization
Imports System.Runtime.InteropServices

<Serializable()> _
Partial Public Class CBlockScoring
    Inherits CStrategyBlockBase
    Implements System.Runtime.Serialization.ISerializable
    Implements IDisposable

#Region " Local constants "
    ''' <summary>
    ''' Suffix joined to msUniqueID to name the inputs table; CreateAllTables, ValidateTables,
    ''' LoadInputs and DeleteSettings all build the name the same way, so a block with ID "B7" uses
    ''' the table "B7_NNInputs".
    ''' </summary>
    Private Const INPUTS_TABLE As String = "_NNInputs"
    ''' <summary>
    ''' Suffix for the per-input parameter table, whose rows are keyed by input number and parameter
    ''' index (see CreateSystemParamsTable); with ID "B7" the table is "B7_SystemParams".
    ''' </summary>
    Private Const SYSTEMPARAMS_TABLE As String = "_SystemParams"
#End Region

#Region " Class Data "

#Region " Operation Settings "
    ''' <summary>
    ''' Strategy database file; every Jet connection string in this class ends with it as Data
    ''' Source. SetBlocks points it at another strategy for a while and restores it in Finally, so
    ''' code called in between reads that other file.
    ''' </summary>
    Private msStrategyPath As String
    ''' <summary>
    ''' Script name prefix made in LoadSettings (and again in DeleteSettings) from the strategy name
    ''' and unique ID; input scripts are named with this prefix plus "Input", and
    ''' CStrategyManager.DeleteScriptsOfThisBlock receives the prefix to find this block's scripts.
    ''' </summary>
    Private msVBARootName As String
    ''' <summary>
    ''' The next three values are shown and returned by the edit form; LoadINISettings reads the
    ''' symbol only for non-global networks, the date only for dynamic ones and the individual only
    ''' for clustered ones, while SaveINISettings writes all three every time.
    ''' </summary>
    Private msSelectedSymbol As String
    Private mdSelectedDate As Date
    Private mnSelectedIndividual As Integer
#End Region

#Region " Input Settings "
    ''' <summary>
    ''' TypeInput items in a 1-based Collection, rebuilt by InitInputs inside ApplySettings from the
    ''' two input tables; its Count gates Trainable and Analyze (at least two inputs) and decides
    ''' how many stats tables GetObjectData looks for.
    ''' </summary>
    Private mcolInputs As Collection
    ''' <summary>
    ''' Filled by InitStops from the INI; mbTradePlan and moTradePlans go to GetTargetOrders when
    ''' targets are computed, and Description reports "Trade Plan" or "Orders" from mbTradePlan.
    ''' </summary>
    Private moStops As CBlockStops
    Private moTradePlans As CBlockTradePlans
    Private mbTradePlan As Boolean
#End Region
#Region " Train Settings "
    ''' <summary>
    ''' Date range covered by collected samples. InitializeDataCollection resets start to today and
    ''' end to the default date literal when no samples exist, so the min and max updates in
    ''' PerformDataCollection can only widen it from there.
    ''' </summary>
    Private mdTrainDateStart As Date
    Private mdTrainDateEnd As Date
    ''' <summary>
    ''' Row counts of the long and short sample tables, set by CountSamples; SaveDataToTable numbers
    ''' new rows after them and PerformFinalTasks stores them in the INI.
    ''' </summary>
    Private mnLongSamples As Integer
    Private mnShortSamples As Integer
    ''' <summary>
    ''' Main timeframe read from goGlobals when collection starts; PerformDataCollection only
    ''' collects bars from a data source with exactly this periodicity and compression.
    ''' </summary>
    Private mnTrainPeriodicity As enuPeriodicity
    Private mnTrainCompression As Short
#End Region

#Region " Score Settings "

    ''' <summary>
    ''' Thresholds used in Score: a bar becomes a long or short signal when its score, or its raw
    ''' prediction while mbTargetCutoff is set, is at least the matching cutoff.
    ''' </summary>
    Private mfLongCutoff As Single
    Private mfShortCutoff As Single
    ''' <summary>
    ''' With mbCollect this decides whether Trainable reports a train type and whether Analyze runs
    ''' the collection and training passes; PerformFinalTasks sets it False once any network exists.
    ''' </summary>
    Private mbRetrain As Boolean
    ''' <summary>
    ''' Chooses the quantity CalculateTargetPerRecord stores as the training target and, in
    ''' AssignScore and CalculateActualScore, whether a score is clamped to 0..100 or kept as a raw
    ''' prediction.
    ''' </summary>
    Private mnTargetType As CNeuralNetwork.enuTargetType
    Private mbShowLongSettings As Boolean
    ''' <summary>
    ''' When above zero PerformRescale asks each network whether every input value is within range,
    ''' passing this count to IsWithinRange; zero skips the range check.
    ''' </summary>
    Private mnIgnoreSamples As Integer
    ''' <summary>
    ''' When set AssignScore appends one line per bar to a text file through LogScore, and actual
    ''' target values are computed for comparison.
    ''' </summary>
    Private mbLogScore As Boolean
    ''' <summary>
    ''' Extra parameter for the range and Hurst targets, also the divisor for tick-profit targets
    ''' when the data source reports a tick size of zero.
    ''' </summary>
    Private mfTargetParameter As Single
    Private msVBATargetLong As String
    Private msVBATargetshort As String
    Private mbCollect As Boolean
    ''' <summary>
    ''' Cutoff mode: Score compares raw predictions instead of 0..100 scores, and AssignScore skips
    ''' clamping; mfTickMultiplier then scales predictions down (see AssignScore).
    ''' </summary>
    Private mbTargetCutoff As Boolean
    Private mfTickMultiplier As Single

#End Region
#Region " Data collection "
    ''' <summary>
    ''' mdtNNInputs and mdtSystemParams hold this block's rows of the two input tables; mdsData is
    ''' the DataSet that CADOConnection.ConnectTables links them into on the Number column, and
    ''' EditSettingsEx checks it for changes.
    ''' </summary>
    Private mdtNNInputs As DataTable
    Private mdtSystemParams As DataTable
    Private mdsData As DataSet
    ''' <summary>
    ''' Weight, grid, certainty, statistics and regression tables of both networks held in memory,
    ''' so they can be serialized and written into another file by CopyNetworks; the L and S
    ''' suffixes mark the long and short network.
    ''' </summary>
    Private mdtWihL As DataTable
    Private mdtWihS As DataTable
    Private mdtWhhL As DataTable
    Private mdtWhhS As DataTable
    Private mdtWhoL As DataTable
    Private mdtWhoS As DataTable
    Private mdtGridL As DataTable
    Private mdtGridS As DataTable
    Private mdtCertaintyL As DataTable
    Private mdtCertaintyS As DataTable
    Private madtStatsL() As DataTable
    Private madtStatsS() As DataTable
    Private mdtRegressionL As DataTable
    Private mdtRegressionS As DataTable
    ''' <summary>
    ''' Exit stops; Description reports "N-Bar" when the first is enabled, otherwise "Next Pivot
    ''' Point" when the second is, and SaveINISettings writes both.
    ''' </summary>
    Private moStopNBar As CStopBase
    Private moStopNPP As CStopBase
#End Region

#Region " Neural Network "
    ''' <summary>
    ''' Template networks: they carry the settings read from the INI, and most feature switches
    ''' (Global, Dynamic, Cluster, DataMining) are read from moLongNN only; trained copies live in
    ''' matNN.
    ''' </summary>
    Private moLongNN As CNeuralNetwork
    Private moShortNN As CNeuralNetwork
    ''' <summary>
    ''' One entry per date window, symbol and cluster individual, built in LoadNetworksFromDB in
    ''' date, then symbol, then individual order; LoadLocalNetwork searches it from the end, and
    ''' InitializeDynamicBoundaries also fills it with empty windows.
    ''' </summary>
    Private matNN() As CDynamicClusterNetwork
    ''' <summary>
    ''' How AssignScore combines the individuals of a cluster: average, minimum or maximum of their
    ''' scores and predictions.
    ''' </summary>
    Private mnClusterMethod As enuClusterMethod

    ' For caching NN-scores:
    Private mcolLongNNScoreValues As Dictionary(Of String, Short())
    ''' <summary>
    ''' Score caches keyed by "symbol;periodicity;compression"; the date dictionary keeps the date
    ''' of the last bar scored, so Analyze reuses cached arrays only when the data still ends on
    ''' that same bar.
    ''' </summary>
    Private mcolShortNNScoreValues As Dictionary(Of String, Short())
    Private mcolNNScoreLastDate As Dictionary(Of String, DateTime)
#End Region

#End Region

    ''' <summary>
    ''' A new block has no inputs yet (LoadSettings fills the tables and the networks from the
    ''' strategy), empty score caches and the settings ApplySettings gives when nothing is stored.
    ''' </summary>
    Public Sub New()
        ' The caches must exist before Analyze looks them up; LoadSettings replaces them again so
        ' scores from an earlier strategy file are dropped.
        mcolLongNNScoreValues = New Dictionary(Of String, Short())
        mcolShortNNScoreValues = New Dictionary(Of String, Short())
        mcolNNScoreLastDate = New Dictionary(Of String, DateTime)

        ' Empty tables give InitInputs something to read in ApplySettings, which then leaves
        ' mcolInputs empty until LoadSettings or deserialization fills the tables.
        mdtNNInputs = New DataTable
        mdtSystemParams = New DataTable
        ' A new CIni holds no stored values, so every LoadData call inside ApplySettings falls
        ' back to its default; False keeps InitStops from doing its full initialization.
        ApplySettings(New CIni, False)
        mbDirty = True
    End Sub

    ''' <summary>
    ''' Deserialization constructor: Me.New() first creates the caches and default settings, then
    ''' every field written by GetObjectData is read back under the same key; the block is marked
    ''' dirty with a fresh settings date so it counts as changed.
    ''' </summary>
    Protected Sub New(ByVal oData As System.Runtime.Serialization.SerializationInfo, ByVal oContext As System.Runtime.Serialization.StreamingContext)
        Me.New()
        mbDirty = True
        mdSettingsDate = Now()

        mdtNNInputs = CType(oData.GetValue("mdtNNInputs", GetType(System.Data.DataTable)), System.Data.DataTable)
        mdtSystemParams = CType(oData.GetValue("mdtSystemParams", GetType(System.Data.DataTable)), System.Data.DataTable)
        ' The DataSet is not in the stream; it is rebuilt from the two restored tables by linking
        ' them on Number, as LoadInputs does.
        mdsData = CADOConnection.ConnectTables("Parameters", mdtNNInputs, "Number", mdtSystemParams, "Number")

        ' Networks come back as serialized; network tables stored as Nothing by GetObjectData (no
        ' trained tables found) come back as Nothing too.
        moLongNN = CType(oData.GetValue("moLongNN", GetType(CNeuralNetwork)), CNeuralNetwork)
        moShortNN = CType(oData.GetValue("moShortNN", GetType(CNeuralNetwork)), CNeuralNetwork)

        mdtWihL = CType(oData.GetValue("mdtWihL", GetType(System.Data.DataTable)), System.Data.DataTable)
        mdtWihS = CType(oData.GetValue("mdtWihS", GetType(System.Data.DataTable)), System.Data.DataTable)
        mdtWhhL = CType(oData.GetValue("mdtWhhL", GetType(System.Data.DataTable)), System.Data.DataTable)
        mdtWhhS = CType(oData.GetValue("mdtWhhS", GetType(System.Data.DataTable)), System.Data.DataTable)
        mdtWhoL = CType(oData.GetValue("mdtWhoL", GetType(System.Data.DataTable)), System.Data.DataTable)
        mdtWhoS = CType(oData.GetValue("mdtWhoS", GetType(System.Data.DataTable)), System.Data.DataTable)
        mdtGridL = CType(oData.GetValue("mdtGridL", GetType(System.Data.DataTable)), System.Data.DataTable)
        mdtGridS = CType(oData.GetValue("mdtGridS", GetType(System.Data.DataTable)), System.Data.DataTable)
        mdtCertaintyL = CType(oData.GetValue("mdtCertaintyL", GetType(System.Data.DataTable)), System.Data.DataTable)
        mdtCertaintyS = CType(oData.GetValue("mdtCertaintyS", GetType(System.Data.DataTable)), System.Data.DataTable)
        madtStatsL = CType(oData.GetValue("madtStatsL", GetType(DataTable())), DataTable())
        madtStatsS = CType(oData.GetValue("madtStatsS", GetType(DataTable())), DataTable())
        mdtRegressionL = CType(oData.GetValue("mdtRegressionL", GetType(System.Data.DataTable)), System.Data.DataTable)
        mdtRegressionS = CType(oData.GetValue("mdtRegressionS", GetType(System.Data.DataTable)), System.Data.DataTable)

        Dim oIni As CIni
        ' Settings are applied last because ApplySettings rebuilds mcolInputs from the two tables
        ' restored above; running it earlier would build inputs from the empty tables New created.
        oIni = CType(oData.GetValue("oIni", GetType(CIni)), CIni)
        ApplySettings(oIni, False)
    End Sub

    ''' <summary>
    ''' Serializes the input tables and template networks, then re-reads every network table of this
    ''' block from the strategy file so the stream holds the stored state, and finally adds a CIni
    ''' filled from the current fields. msStrategyPath must name a readable database, and moLongNN
    ''' and moShortNN must exist because their ExtraLayer values are read unconditionally below.
    ''' </summary>
    <Security.Permissions.SecurityPermissionAttribute(Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)> _
    Protected Sub GetObjectData(ByVal oData As System.Runtime.Serialization.SerializationInfo, ByVal oContext As System.Runtime.Serialization.StreamingContext) Implements ISerializable.GetObjectData
        Dim oIni As New CIni
        Dim oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;" & _
               "Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;" & _
               "Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;" & _
               "Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;" & _
               "Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;" & _
               "Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;" & _
               "Persist Security Info=False;Data Source=" & Me.msStrategyPath)

        'Write the data
        oData.AddValue("mdtNNInputs", mdtNNInputs, GetType(System.Data.DataTable))
        oData.AddValue("mdtSystemParams", mdtSystemParams, GetType(System.Data.DataTable))

        oData.AddValue("moLongNN", moLongNN, GetType(CNeuralNetwork))
        oData.AddValue("moShortNN", moShortNN, GetType(CNeuralNetwork))
        Dim bLongTablesFound As Boolean
        Dim bShortTablesFound As Boolean
        ' Each query is built as "SELECT * FROM [" + table + "] ORDER BY ..." plus the suffix from
        ' EditOrderStatement; for ID "B7" and a non-global dynamic long network it reads "SELECT *
        ' FROM [B7_Winputhidden-L] ORDER BY ID ASC, Symbol ASC, Date ASC".
        Dim sSqlSelect As String = "SELECT * FROM ["
        Dim sSqlOrderASCID As String = "] ORDER BY ID ASC"
        Dim sSqlOrderEpochASC As String = "] ORDER BY Epoch ASC"
        Dim sTableName As String
        Dim sSQL As String
        Dim sSqlOrderBinAsc As String = "] ORDER BY Bin ASC"

        oConn.Open()
        ' Whether the long input-to-hidden table exists decides which long tables are written to
        ' the stream at the end, not only this one; the short side works the same way below.
        sTableName = msUniqueID & "_Winputhidden-L"
        bLongTablesFound = oConn.TableExists(sTableName)
        If bLongTablesFound Then
            ' The old in-memory table is disposed before it is replaced by a fresh read, so the
            ' field always refers to the copy just loaded.
            If Not mdtWihL Is Nothing Then mdtWihL.Dispose()
            sSQL = sSqlSelect & sTableName & sSqlOrderASCID & EditOrderStatement(True)
            mdtWihL = oConn.GetDataTable(sSQL, sTableName)
        End If
        sTableName = msUniqueID & "_Winputhidden-S"
        bShortTablesFound = oConn.TableExists(sTableName)
        If bShortTablesFound Then
            If Not mdtWihS Is Nothing Then mdtWihS.Dispose()
            sSQL = sSqlSelect & sTableName & sSqlOrderASCID & EditOrderStatement(False)
            mdtWihS = oConn.GetDataTable(sSQL, sTableName)
        End If

        sTableName = msUniqueID & "_Whiddenhidden-L"
        If oConn.TableExists(sTableName) Then
            If Not mdtWhhL Is Nothing Then mdtWhhL.Dispose()
            sSQL = sSqlSelect & sTableName & sSqlOrderASCID & EditOrderStatement(True)
            mdtWhhL = oConn.GetDataTable(sSQL, sTableName)
        End If
        sTableName = msUniqueID & "_Whiddenhidden-S"
        If oConn.TableExists(sTableName) Then
            If Not mdtWhhS Is Nothing Then mdtWhhS.Dispose()
            sSQL = sSqlSelect & sTableName & sSqlOrderASCID & EditOrderStatement(False)
            mdtWhhS = oConn.GetDataTable(sSQL, sTableName)
        End If

        sTableName = msUniqueID & "_Whiddenoutput-L"
        If oConn.TableExists(sTableName) Then
            If Not mdtWhoL Is Nothing Then mdtWhoL.Dispose()
            sSQL = sSqlSelect & sTableName & sSqlOrderASCID & EditOrderStatement(True)
            mdtWhoL = oConn.GetDataTable(sSQL, sTableName)
        End If
        sTableName = msUniqueID & "_Whiddenoutput-S"
        If oConn.TableExists(sTableName) Then
            If Not mdtWhoS Is Nothing Then mdtWhoS.Dispose()
            sSQL = sSqlSelect & sTableName & sSqlOrderASCID & EditOrderStatement(False)
            mdtWhoS = oConn.GetDataTable(sSQL, sTableName)
        End If

        sTableName = msUniqueID & "_Grid-L"
        If oConn.TableExists(sTableName) Then
            If Not mdtGridL Is Nothing Then mdtGridL.Dispose()
            sSQL = sSqlSelect & sTableName & sSqlOrderASCID & EditOrderStatement(True)
            mdtGridL = oConn.GetDataTable(sSQL, sTableName)
        End If
        sTableName = msUniqueID & "_Grid-S"
        If oConn.TableExists(sTableName) Then
            If Not mdtGridS Is Nothing Then mdtGridS.Dispose()
            sSQL = sSqlSelect & sTableName & sSqlOrderASCID & EditOrderStatement(False)
            mdtGridS = oConn.GetDataTable(sSQL, sTableName)
        End If

        ' Certainty tables are ordered by Epoch rather than ID, with the same per-network suffix
        ' after it.
        sTableName = msUniqueID & "_Certainty-L"
        If oConn.TableExists(sTableName) Then
            If Not mdtCertaintyL Is Nothing Then mdtCertaintyL.Dispose()
            sSQL = sSqlSelect & sTableName & sSqlOrderEpochASC & EditOrderStatement(True)
            mdtCertaintyL = oConn.GetDataTable(sSQL, sTableName)
        End If
        sTableName = msUniqueID & "_Certainty-S"
        If oConn.TableExists(sTableName) Then
            If Not mdtCertaintyS Is Nothing Then mdtCertaintyS.Dispose()
            sSQL = sSqlSelect & sTableName & sSqlOrderEpochASC & EditOrderStatement(False)
            mdtCertaintyS = oConn.GetDataTable(sSQL, sTableName)
        End If

        ' One stats table per input, named "_Stats" plus the 1-based input number plus -L or -S
        ' and ordered by Bin; ReDim Preserve grows the array so slot i-1 holds input i, and a
        ' missing table leaves its slot as it was.
        If Not mcolInputs Is Nothing Then
            For i As Integer = 1 To mcolInputs.Count
                sTableName = msUniqueID & "_Stats" & CStr(i) & "-L"
                If oConn.TableExists(sTableName) Then
                    sSQL = sSqlSelect & sTableName & sSqlOrderBinAsc & EditOrderStatement(True)
                    ReDim Preserve Me.madtStatsL(i - 1)
                    If Not madtStatsL(i - 1) Is Nothing Then madtStatsL(i - 1).Dispose()
                    madtStatsL(i - 1) = oConn.GetDataTable(sSQL, sTableName)
                End If
            Next i
            For i As Integer = 1 To mcolInputs.Count
                sTableName = msUniqueID & "_Stats" & CStr(i) & "-S"
                If oConn.TableExists(sTableName) Then
                    sSQL = sSqlSelect & sTableName & sSqlOrderBinAsc & EditOrderStatement(False)
                    ReDim Preserve Me.madtStatsS(i - 1)
                    If Not madtStatsS(i - 1) Is Nothing Then madtStatsS(i - 1).Dispose()
                    madtStatsS(i - 1) = oConn.GetDataTable(sSQL, sTableName)
                End If
            Next i
        End If

        ' Long tables go into the stream only when the long input-to-hidden table was found,
        ' otherwise Nothing; the hidden-to-hidden table also needs ExtraLayer. IIf and And
        ' evaluate all their operands, so moLongNN.ExtraLayer is read even when no table was
        ' found.
        oData.AddValue("mdtWihL", IIf(bLongTablesFound, mdtWihL, Nothing), GetType(System.Data.DataTable))
        oData.AddValue("mdtWhhL", IIf(bLongTablesFound And moLongNN.ExtraLayer, mdtWhhL, Nothing), GetType(System.Data.DataTable))
        oData.AddValue("mdtWhoL", IIf(bLongTablesFound, mdtWhoL, Nothing), GetType(System.Data.DataTable))
        oData.AddValue("mdtGridL", IIf(bLongTablesFound, mdtGridL, Nothing), GetType(System.Data.DataTable))
        oData.AddValue("mdtCertaintyL", IIf(bLongTablesFound, mdtCertaintyL, Nothing), GetType(System.Data.DataTable))
        oData.AddValue("madtStatsL", IIf(bLongTablesFound, Me.madtStatsL, Nothing), GetType(DataTable()))
        oData.AddValue("mdtRegressionL", IIf(bLongTablesFound, mdtRegressionL, Nothing), GetType(System.Data.DataTable))

        oData.AddValue("mdtWihS", IIf(bShortTablesFound, mdtWihS, Nothing), GetType(System.Data.DataTable))
        oData.AddValue("mdtWhhS", IIf(bShortTablesFound And moShortNN.ExtraLayer, mdtWhhS, Nothing), GetType(System.Data.DataTable))
        oData.AddValue("mdtWhoS", IIf(bShortTablesFound, mdtWhoS, Nothing), GetType(System.Data.DataTable))
        oData.AddValue("mdtGridS", IIf(bShortTablesFound, mdtGridS, Nothing), GetType(System.Data.DataTable))
        oData.AddValue("mdtCertaintyS", IIf(bShortTablesFound, mdtCertaintyS, Nothing), GetType(System.Data.DataTable))
        oData.AddValue("madtStatsS", IIf(bShortTablesFound, Me.madtStatsS, Nothing), GetType(DataTable()))
        oData.AddValue("mdtRegressionS", IIf(bShortTablesFound, mdtRegressionS, Nothing), GetType(System.Data.DataTable))

        oConn.Close()
        oConn.Dispose()
        oConn = Nothing

        ' The INI object is filled from the current fields and serialized whole; the deserializing
        ' constructor hands it to ApplySettings.
        SaveINISettings(oIni)
        oData.AddValue("oIni", oIni, GetType(CIni))
    End Sub

    ''' <summary>
    ''' Returns Block's Name
    ''' </summary>
    ''' <returns>Strategy Block's Name</returns>
    Public Overrides Function Name() As String
        ' Each member here wraps its body in Try with a When filter: FilterNativeException fills
        ' sNativeInfo for LogError, and after a logged exception the function ends without a
        ' Return and so yields its type's default value.
        Dim sNativeInfo As String = String.Empty
        Try
            Return "NN Score"
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns Block's Description
    ''' </summary>
    ''' <returns>Strategy Block's Description</returns>
    ''' <remarks>
    ''' Used on the Strategy Maker toolbar
    ''' </remarks>
    Public Overrides Function Description() As String
        Dim sNativeInfo As String = String.Empty
        Dim sSignalType As String
        Dim bLongTrained As Boolean, bShortTrained As Boolean
        Dim bLongData, bShortData, bCluster, bDynamic As Boolean

        ' Without a strategy path (before LoadSettings) the trained flags stay False, so the text
        ' starts with "Not Trained".
        Try
            'A try/catch is used here, as exceptions have been thrown when this function is
            'called during the finalizing of a strategy.
            'Dispose is called after the ADOConnection calls, in order to keep the database from staying
            'locked longer than necessary
            If Not msStrategyPath Is Nothing Then
                Dim oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;" & _
                        "Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;" & _
                        "Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;" & _
                        "Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;" & _
                        "Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;" & _
                        "Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;" & _
                        "Persist Security Info=False;Data Source=" & Me.msStrategyPath)
                oConn.Open()
                ' CheckNetworkExistance is called on the long template but reports both
                ' directions; either trained direction makes the first line read "Trained".
                ' moLongNN must already exist.
                moLongNN.CheckNetworkExistance(oConn, Me.msUniqueID, bLongTrained, bShortTrained, bLongData, bShortData, bCluster, bDynamic)
                oConn.Close()
                oConn.Dispose()
            End If

            ' Example: a trained network with 3 inputs, both stops disabled and no trade plan
            ' gives "Trained", "3 Inputs" and "Orders" on three lines; with no inputs the second
            ' line is "Not Configured" and nothing follows.
            sSignalType = CStr(IIf(bLongTrained Or bShortTrained, "", "Not ")) & "Trained" & vbCrLf
            If mcolInputs Is Nothing OrElse mcolInputs.Count = 0 Then
                sSignalType = sSignalType & "Not Configured"
            Else
                sSignalType = sSignalType & CStr(mcolInputs.Count) & " Input" & CStr(IIf((mcolInputs.Count > 1), "s", "")) & vbCrLf
                ' Stops take priority over the trade-plan flag: N-Bar first, then Next Pivot
                ' Point, and only with both disabled does mbTradePlan decide between "Trade Plan"
                ' and "Orders".
                If Me.moStopNBar.Enabled Then
                    sSignalType = sSignalType & "N-Bar"
                ElseIf Me.moStopNPP.Enabled Then
                    sSignalType = sSignalType & "Next Pivot Point"
                Else
                    If mbTradePlan Then
                        sSignalType = sSignalType & "Trade Plan"
                    Else
                        sSignalType = sSignalType & "Orders"
                    End If
                End If
            End If

            ' TL translates the assembled text as a whole before it is shown.
            Return TL(sSignalType)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns Block's Long Description
    ''' </summary>
    ''' <remarks>
    ''' Used on the Strategy Maker toolbar
    ''' </remarks>
    Public Overrides Function LongDescription() As String
        Dim sNativeInfo As String = String.Empty
        Try
            Return "Assings a score to the signal line using neural network technology"
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns Signal line's Name
    ''' </summary>
    ''' <returns>Signal line's Name</returns>
    Public Overrides ReadOnly Property Symbol() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return ""
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Returns the complete list of symbols as a string, separated by a |
    ''' </summary>
    Friend ReadOnly Property SymbolEx() As String
        Get
            ' Builds a "|"-separated list of distinct non-empty input symbols in input order;
            ' inputs with symbols "", "AAA", "BBB", "AAA" give "AAA|BBB".
            Dim sSymbol As String = ""
            Dim asSymbolList() As String
            Dim oInput As TypeInput

            If mcolInputs Is Nothing Then
                Return ""
            End If

            With mcolInputs
                For i As Integer = 1 To .Count
                    oInput = CType(mcolInputs.Item(i), TypeInput)
                    If oInput.sSymbol.Length > 0 Then
                        If sSymbol.Length = 0 Then
                            ' The first non-empty symbol seeds both the array and the string; the
                            ' Contains test just below then finds it, so it is not added twice.
                            ReDim asSymbolList(0)
                            asSymbolList(0) = oInput.sSymbol
                            sSymbol = oInput.sSymbol
                        End If

                        ' Contains is the LINQ extension on arrays and is case-sensitive, so "aaa"
                        ' and "AAA" would both be listed.
                        If Not asSymbolList.Contains(oInput.sSymbol) Then
                            ReDim Preserve asSymbolList(asSymbolList.Length)
                            asSymbolList(asSymbolList.Length - 1) = oInput.sSymbol
                            sSymbol &= "|" & oInput.sSymbol
                        End If
                    End If
                Next i
            End With
            Return sSymbol
        End Get
    End Property

    ''' <summary>
    ''' Returns Signal line's time frame
    ''' </summary>
    Public Overrides ReadOnly Property Timeframe() As Integer
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return 0
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Returns True if block accecpts many output links from other blocks
    ''' </summary>
    Public Overrides ReadOnly Property AcceptsMultipleConnections() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return False
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Returns True if block has tracks
    ''' </summary>
    Public Overrides ReadOnly Property HasTracks() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return False
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Returns True if block has voting power
    ''' </summary>
    Public Overrides ReadOnly Property HasVote() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return True
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Returns True if block has filtering
    ''' </summary>
    Public Overrides ReadOnly Property HasFilters() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return False
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Returns True if block can be used as last block
    ''' </summary>
    Public Overrides ReadOnly Property AllowedAsLastBlock() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return True
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Checks if block can be trained
    ''' </summary>
    Public Overrides ReadOnly Property Trainable() As enuAITrain
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' Only a block that retrains or collects and has more than one input reports a
                ' train type; TrainType then decides between full training and none. mcolInputs
                ' must not be Nothing here.
                If (mbRetrain Or mbCollect) And mcolInputs.Count > 1 Then
                    Return TrainType()
                Else
                    Return enuAITrain.enuAITrainNone
                End If
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Loads the Block's settings
    ''' </summary>
    ''' <param name="sStrategyPath">Strategy path</param>
    ''' <param name="sProfilePath">Profile path</param>
    Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String)
        Dim sNativeInfo As String = String.Empty
        Try
            ' Passing Nothing for both the DAO database and the ADO connection makes the other
            ' overload use sStrategyPath and open its own Jet connection.
            Me.LoadSettings(sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, Nothing, Nothing)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String, ByVal oDB As dao.Database, ByVal oADOConn As System.Data.OleDb.OleDbConnection)
        Dim sNativeInfo As String = String.Empty
        Dim oConn As CADOConnection = Nothing
        Try
            Dim sVBAScripts As New System.Collections.Generic.HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

            ' Or evaluates both sides; if either object is missing the given path is used,
            ' otherwise the path comes from the DAO database's Name and the given ADO connection
            ' is reused below.
            If oDB Is Nothing Or oADOConn Is Nothing Then
                msStrategyPath = sStrategyPath
            Else
                msStrategyPath = oDB.Name
            End If

            ' Fresh caches, so scores cached for an earlier file cannot be returned for this one.
            mcolLongNNScoreValues = New Dictionary(Of String, Short())
            mcolShortNNScoreValues = New Dictionary(Of String, Short())
            mcolNNScoreLastDate = New Dictionary(Of String, DateTime)

            Dim oIni As CIni
            Dim sStrategyName As String

            sStrategyName = System.IO.Path.GetFileNameWithoutExtension(msStrategyPath)

            ' For a strategy file "Strat.ots" and ID "B7" the text passed to ScriptNameFix is
            ' "Strat_B7_"; input scripts are named after that prefix plus "Input".
            msVBARootName = CIDE.ScriptNameFix(sStrategyName & "_" & msUniqueID & "_")
            Dim sInputsName As String = msVBARootName & "Input"
            goProcess.ProcessMajor = TL("Loading: %1: %2", System.IO.Path.GetFileNameWithoutExtension(msStrategyPath), msUniqueID)

            ' Settings live in this block's INI section inside the strategy file, opened with the
            ' strategy password and, when given, the caller's DAO database.
            oIni = New CIni(msStrategyPath, Me.msUniqueID, sStrategyPassWord, oDB)

            If oDB Is Nothing Or oADOConn Is Nothing Then
                oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;" & _
               "Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;" & _
               "Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;" & _
               "Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;" & _
               "Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;" & _
               "Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;" & _
               "Persist Security Info=False;Data Source=" & Me.msStrategyPath, sStrategyPassWord)
            Else
                oConn = New CADOConnection(oADOConn)
            End If

            ' A reused connection may already be open, so it is opened only when closed.
            If oConn.State = ConnectionState.Closed Then oConn.Open()

            ' Order matters: CheckVersion upgrades older schemas (which may create tables),
            ' CreateAllTables adds whatever input tables are still missing, and ValidateTables
            ' then raises if the schema is still wrong, which skips the rest of the load.
            CheckVersion(oIni, oConn)
            CreateAllTables(oConn, oIni)
            ValidateTables(oConn)

            modAIUtils.UpdateMeasurements(oConn, Me.msUniqueID, OSUtility.enuAIType.eNeuralNet, False)
            ' Inputs are loaded before ApplySettings because ApplySettings rebuilds mcolInputs
            ' from these tables; InitNetworks comes first so the templates exist, and
            ' InitializeNetworksFromDB then rebuilds matNN from the stored network tables.
            LoadInputs(oConn)
            InitNetworks(msStrategyPath, oIni)
            ApplySettings(oIni, True)
            InitializeNetworksFromDB(oIni)
            ' The default date literal marks "never stored"; the first load stamps the current
            ' time and writes it back so later loads keep the same settings date.
            Me.mdSettingsDate = oIni.LoadData("General", "SettingsDate", #1/1/1970#)
            If Me.mdSettingsDate = #1/1/1970# Then
                Me.mdSettingsDate = Now()
                oIni.SaveData("General", "SettingsDate", Me.mdSettingsDate)
            End If

            oIni.Dispose()
            oConn.Close()
            oConn.Dispose()

            oConn = Nothing
            oIni.Dispose()
            oIni = Nothing

            ' A completed load is the saved state, so the block is not dirty.
            mbDirty = False
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally
            ' On success oConn was already disposed and set to Nothing, so this only runs after a
            ' failure and releases the connection that was left open.
            If oConn IsNot Nothing Then oConn.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Saves the Block's settings
    ''' </summary>
    ''' <param name="sPath">Profile path</param>
    Public Overrides Sub SaveSettings(ByVal sPath As String, ByVal bReSave As Boolean)
        Dim sNativeInfo As String = String.Empty
        Try
            Dim oIni As New CIni(sPath, Me.msUniqueID)
            Dim oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;" & _
                        "Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;" & _
                        "Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;" & _
                        "Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;" & _
                        "Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;" & _
                        "Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;" & _
                        "Persist Security Info=False;Data Source=" & sPath)
            Dim sSQL As String
            Dim oDataTable As DataTable

            goProcess.ProcessMajor = TL("Saving: %1: %2", System.IO.Path.GetFileNameWithoutExtension(sPath), Me.msUniqueID)

            ' The settings date changes only when something was edited since the last save.
            If Me.mbDirty Then mdSettingsDate = Now

            ' Re-save writes the whole block into the file at sPath: input tables, version label,
            ' network tables and settings. The other branch empties and rewrites only the two
            ' input tables in the same file, for compaction.
            If bReSave Then
                oConn.Open()

                'Resave
                CreateAllTables(oConn, oIni)
                ' The version label written here is what CheckVersion reads on the next load, and
                ' it runs every upgrade step listed after this label.
                oIni.SaveData("General", "StrategyVersion", "2006 R1")

                oConn.Close()

                'Resave tables (if needed)
                sSQL = "SELECT * FROM [" & Me.msUniqueID & "_NNInputs] ORDER BY Number ASC"
                ' The target table is named by the SELECT statement handed to Update; the rows
                ' come from the copy CopyAdd makes of the in-memory table, which is disposed
                ' afterwards.
                oDataTable = CADOConnection.CopyAdd(Me.mdtNNInputs)
                oConn.Update(oDataTable, sSQL)
                oDataTable.Dispose()
                oDataTable = Nothing

                'Resave tables (if needed)
                sSQL = "SELECT * FROM [" & Me.msUniqueID & "_SystemParams] ORDER BY Number ASC, Parameter ASC"
                oDataTable = CADOConnection.CopyAdd(Me.mdtSystemParams)
                oConn.Update(oDataTable, sSQL)
                oDataTable.Dispose()
                oDataTable = Nothing

                'If neural networks haven't been loaded 
                'as a result of an Edit, we load the tables:
                If msStrategyPath IsNot Nothing AndAlso msStrategyPath.Length > 0 AndAlso mdtCertaintyL Is Nothing AndAlso mdtCertaintyS Is Nothing Then
                    oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;" & _
                                            "Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;" & _
                                            "Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;" & _
                                            "Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;" & _
                                            "Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;" & _
                                            "Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;" & _
                                            "Persist Security Info=False;Data Source=" & msStrategyPath)
                    oConn.Open()
                    Dim bLongTablesFound As Boolean
                    Dim bShortTablesFound As Boolean
                    Dim bLongData, bShortData, bCluster, bDynamic As Boolean
                    Me.moLongNN.CheckNetworkExistance(oConn, Me.msUniqueID, bLongTablesFound, bShortTablesFound, bLongData, bShortData, bCluster, bDynamic)

                    If bLongTablesFound Then
                        moLongNN.LoadDataTables(oConn, True, Me.msUniqueID, Me.mdtWihL, Me.mdtWhhL, Me.mdtWhoL, Me.mdtGridL, Me.mdtCertaintyL, Me.madtStatsL, Me.mdtRegressionL)
                    End If
                    If bShortTablesFound Then
                        moShortNN.LoadDataTables(oConn, False, Me.msUniqueID, Me.mdtWihS, Me.mdtWhhS, Me.mdtWhoS, Me.mdtGridS, Me.mdtCertaintyS, Me.madtStatsS, Me.mdtRegressionS)
                    End If
                    oConn.Close()
                    oConn.Dispose()
                End If

                ' just in case it wasn't initalized (can happen in CBlocks)
                moLongNN.Path = sPath
                moShortNN.Path = sPath

                'Resave
                oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;" & _
                        "Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;" & _
                        "Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;" & _
                        "Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;" & _
                        "Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;" & _
                        "Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;" & _
                        "Persist Security Info=False;Data Source=" & sPath)
                ' CopyNetworks writes each in-memory network table that is not Nothing into the
                ' file at sPath through this new connection.
                CopyNetworks(oConn)

                oConn.Dispose()

                SaveINISettings(oIni)
            Else
                'Copy tables for each block used in Compacting
                sSQL = "DELETE * FROM [" & Me.msUniqueID & "_NNInputs]"
                oConn.Open()
                oConn.ExecuteNonQuery(sSQL)
                oConn.Close()

                sSQL = "SELECT * FROM [" & Me.msUniqueID & "_NNInputs] ORDER BY Number ASC"
                oDataTable = CADOConnection.CopyAdd(Me.mdtNNInputs)
                oConn.Update(oDataTable, sSQL)
                oDataTable.Dispose()
                oDataTable = Nothing

                'Not Re-Save
                sSQL = "DELETE * FROM [" & Me.msUniqueID & "_SystemParams]"
                oConn.Open()
                oConn.ExecuteNonQuery(sSQL)
                oConn.Close()

                sSQL = "SELECT * FROM [" & Me.msUniqueID & "_SystemParams] ORDER BY Number ASC, Parameter ASC"
                oDataTable = CADOConnection.CopyAdd(Me.mdtSystemParams)
                oConn.Update(oDataTable, sSQL)
                oDataTable.Dispose()
                oDataTable = Nothing

                SaveINISettings(oIni)
                ' Re-applying the settings rebuilds mcolInputs and the stops from the tables and
                ' INI values just written.
                Me.ApplySettings(oIni, True)
            End If

            oConn.Dispose()
            oConn = Nothing

            oIni.Dispose()
            oIni = Nothing
            mbDirty = False

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Allows the user to edit the Block's settings
    ''' </summary>
    ''' <param name="sProfileName">Profile name</param>
    ''' <param name="sStrategyPath">Strategy path</param>
    ''' <returns>Boolean: True if settings should be saved</returns>
    Public Overrides Function EditSettings(ByVal sProfileName As String, ByVal sStrategyPath As String, ByVal delAddBlock As DelegateAddStrategyMakerBlock) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            ' The Strategy Finder parameter and block delegates are both passed as Nothing, so no
            ' parameters are registered.
            Return EditSettingsEx(sProfileName, sStrategyPath, Nothing, Nothing)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Allows the user to edit the Block's settings
    ''' </summary>
    ''' <param name="sProfileName">Profile name</param>
    ''' <param name="sPath">Strategy path</param>
    ''' <returns>Boolean: True if settings should be saved</returns>
    Public Overrides Function EditSettingsEx(ByVal sProfileName As String, ByVal sPath As String, ByVal delAddParam As DelegateAddStrategyFinderParameter, ByVal delAddBlock As DelegateAddStrategyMakerBlock) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Dim frmEdit As New frmBlockScore
            Dim oIni As New CIni
            Dim oIni2 As New CIni
            Dim sVBAScripts As New System.Collections.Generic.HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

            ' Any of the three ARM2 authorizations is enough to edit; without one the dialog is
            ' not shown and False is returned.
            If Not (goSecurity.AuthorizedARM2Stocks() Or goSecurity.AuthorizedARM2Futures() Or goSecurity.AuthorizedARM2Funds()) Then
                MsgBox(TL("You're not authorized to use NN Score."), CType(MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, MsgBoxStyle), TL("Not Authorized"))
                Return False
            End If

            mdelAddParam = delAddParam
            frmEdit.BlockReadOnly = Me.BlockReadOnly

            ' oIni is a snapshot of the current settings, taken before the dialog so it can be
            ' compared with a second snapshot afterwards.
            SaveINISettings(oIni)
            ' The templates reload their settings from that snapshot, so the form starts from the
            ' current values.
            InitNetworks(sPath, oIni)

            Dim sStrategyName As String = System.IO.Path.GetFileNameWithoutExtension(sPath)

            Dim delAddFinderParam As DelegateAddStrategyFinderParameter
            If Not mdelAddParam Is Nothing Then
                ' A parameter delegate is handed to the form only when the caller supplied one;
                ' otherwise it stays Nothing.
                delAddFinderParam = AddressOf MyBase.AddStrategyFinderParameters
            End If

            Call frmEdit.Initialize(sPath, Me.msUniqueID, mcolInputs, moStopNBar, moStopNPP, Me.mnTargetType, Me.mbRetrain, _
                Me.mfLongCutoff, Me.mfShortCutoff, Me.mbShowLongSettings, Me.moLongNN, Me.moShortNN, _
                Me.msVBARootName, Me.msSelectedSymbol, Me.mdSelectedDate, Me.mnSelectedIndividual, _
                Me.mnIgnoreSamples, Me.mbLogScore, goSecurity.AuthorizedDalrizaInternal, _
                Me.mfTargetParameter, Me.msVBATargetLong, Me.msVBATargetshort, Me.mbCollect, Me.mbTargetCutoff, Me.mfTickMultiplier, Me.mnClusterMethod, delAddFinderParam)

            Dim bOK As Boolean = (frmEdit.ShowDialog = DialogResult.OK)

            'Reset networks if Reset Data button is clicked
            If frmEdit.NNResetLong Then
                moLongNN.ResetNetwork()
            End If
            If frmEdit.NNResetShort Then
                moShortNN.ResetNetwork()
            End If

            If frmEdit.NNResetLong Or frmEdit.NNResetShort Then
                Erase matNN
            End If

            If bOK Then

                ' GetValues writes the edited values back through ByRef arguments, the template
                ' networks included.
                frmEdit.GetValues(mcolInputs, moStopNBar, moStopNPP, Me.mnTargetType, Me.mbRetrain, Me.mfLongCutoff, Me.mfShortCutoff, Me.mbShowLongSettings, _
                    Me.moLongNN, Me.moShortNN, Me.msSelectedSymbol, Me.mnIgnoreSamples, Me.msVBATargetLong, Me.msVBATargetshort, Me.mbCollect, _
                    Me.mbTargetCutoff, Me.mfTickMultiplier, Me.mdSelectedDate, Me.mnSelectedIndividual, Me.mnClusterMethod)

                ' The two input tables are rewritten from the edited inputs so that saving and
                ' InitInputs see the same data.
                modAIUtils.UpdateAIDataTables(mcolInputs, OSUtility.enuAIType.eNeuralNet, False, mdtNNInputs, mdtSystemParams)

                'Generalized change monitoring system
                If Not mbDirty Then
                    SaveINISettings(oIni2)
                    mbDirty = (oIni.CompareTo(oIni2) <> 0)
                End If
                If Not mbDirty Then
                    mbDirty = (mdtNNInputs.GetChanges IsNot Nothing)
                End If
                If Not mbDirty Then
                    mbDirty = (mdtSystemParams.GetChanges IsNot Nothing)
                End If

                If Not mbDirty Then
                    mbDirty = (mdsData.GetChanges IsNot Nothing)
                End If

            End If

            ' Scripts are saved and compiled even after Cancel, using the strategy name taken from
            ' sPath.
            Compile(sStrategyName, True)

            oIni.Dispose()
            oIni = Nothing
            oIni2.Dispose()
            oIni2 = Nothing

            frmEdit.Dispose()

            Return bOK
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Overrides Sub DeleteSettings(ByVal sPath As String)
        Dim sNativeInfo As String = String.Empty
        Dim oConn As CADOConnection = Nothing
        Try
            ' The table names come from this block's unique ID; all three tables are dropped only
            ' if they exist, so deleting twice does nothing the second time.
            oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;" & _
                        "Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;" & _
                        "Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;" & _
                        "Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;" & _
                        "Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;" & _
                        "Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;" & _
                        "Persist Security Info=False;Data Source=" & sPath)
            Dim sTableName As String
            Dim sStrategyName As String
            oConn.Open()
            sTableName = Me.msUniqueID & INPUTS_TABLE
            If oConn.TableExists(sTableName) Then
                oConn.ExecuteNonQuery("DROP TABLE [" & Me.msUniqueID & "_NNInputs]")
            End If
            sTableName = Me.msUniqueID & SYSTEMPARAMS_TABLE
            If oConn.TableExists(sTableName) Then
                oConn.ExecuteNonQuery("DROP TABLE [" & Me.msUniqueID & "_SystemParams]")
            End If
            If oConn.TableExists(Me.msUniqueID) Then
                oConn.ExecuteNonQuery("DROP TABLE [" & Me.msUniqueID & "]")
            End If
            oConn.Close()
            oConn.Dispose()
            oConn = Nothing
            ' The connection is closed and released first, so that neither result deletion nor the
            ' compaction that follows is held up by it.
            CNeuralNetwork.DeleteResults(sPath, msUniqueID, False)

            modDBUtils.DBCompact(sPath)

            sStrategyName = System.IO.Path.GetFileNameWithoutExtension(sPath)
            ' The script prefix is rebuilt from sPath, so the scripts deleted belong to the
            ' strategy named by that path.
            msVBARootName = CIDE.ScriptNameFix(sStrategyName & "_" & msUniqueID & "_")
            Call CStrategyManager.DeleteScriptsOfThisBlock(sStrategyName, msVBARootName, Nothing)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally
            If oConn IsNot Nothing Then oConn.Dispose()
        End Try
    End Sub

    Public Function SaveScripts(ByVal sStrategyName As String) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Dim sVBAScripts As New System.Collections.Generic.HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            ' Writes the input and target scripts of this block and collects the names written
            ' into sVBAScripts, which then goes to DeleteScriptsOfThisBlock together with the
            ' prefix.
            modAIUtils.SaveInputScripts(mdtNNInputs, msVBATargetLong, msVBATargetshort, msVBARootName, msVBARootName & "Input", sStrategyName, OSUtility.enuAIType.eNeuralNet, True, False, sVBAScripts)
            'due to an error with autoparam we are going to delete scripts
            'that were orginally in the strategy. This will fix the autoparam problems as long as the writing is done correctly.
            Call CStrategyManager.DeleteScriptsOfThisBlock(sStrategyName, msVBARootName, sVBAScripts)
            Return True
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    '/////////////////////////////////////////////////////////////////////////////////////////////////////
    Public Function Compile(ByVal sStrategyName As String, ByVal bSaveScripts As Boolean) As Boolean
        Dim sNativeInfo As String = String.Empty

        Try
            ' Scripts are written only on request; compilation always runs, and its result is
            ' returned (False after a logged exception).
            If bSaveScripts Then
                SaveScripts(sStrategyName)
            End If

            If modAIUtils.CompileInputScripts(sStrategyName, True) Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

#Region " Timeframe management "
    ' >>> Should be overwritten by muli-timeframe blocks
    Public Overrides Sub SetTimeFrames(ByVal nNumPCs As Short, ByRef anPeriodicity() As enuPeriodicity, ByRef anCompression() As Short)
        Dim sNativeInfo As String = String.Empty
        Try
            Dim oPeriod As CPeriod
            Dim i As Integer

            ' >>> Holds ALL timeframes from all loaded systems (see CTimeFrameControl)
            ' >>> Make sure we override it with the curret list
            ' >>> Needed when calling TimeFrames10 and overwriting global data points from Signals1
            mcolTimeframes = New SortedList(New CPeriod(), nNumPCs)

            ' One CPeriod per entry of the two arrays, which must each hold at least nNumPCs
            ' items; with nNumPCs = 2 and arrays (daily, weekly) and (1, 1) the list gets both
            ' periods in sorted order.
            For i = 0 To nNumPCs - 1
                oPeriod = New CPeriod(CType(anPeriodicity.GetValue(i), EldeLin.enuPeriodicity), CType(anCompression.GetValue(i), Short))
                mcolTimeframes.Add(oPeriod, oPeriod)
            Next i
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

#End Region

#Region " Parameters "

    '/////////////////////////////////////////////////////////////////////////////////////////////////////
    Public Overrides Sub GetParameterList(ByVal colList As System.Collections.SortedList)
        Dim sNativeInfo As String = String.Empty
        Try
            ' These five names are the keys SetParameters looks for, so they must stay spelled
            ' exactly alike, "Ingore Samples" included.
            colList.Add("Long Cutoff", enuFieldType.enuFieldTypeDouble) 'Slider bar
            colList.Add("Short Cutoff", enuFieldType.enuFieldTypeDouble) 'Slider bar
            colList.Add("Ingore Samples", enuFieldType.enuFieldTypeLong) 'Combo box
            colList.Add("Cluster Method", enuFieldType.enuFieldTypeLong) 'Combo box
            colList.Add("Filter Type", enuFieldType.enuFieldTypeBoolean)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Sub SetParameters(ByVal colList As System.Collections.SortedList, ByVal bResetTraining As Boolean)
        Dim sNativeInfo As String = String.Empty
        Try
            ' Only keys present in the list are applied, so a partial list leaves the other
            ' settings as they were; the settings date is refreshed either way.
            If colList.Contains("Long Cutoff") Then mfLongCutoff = CType(colList.Item("Long Cutoff"), Single)
            If colList.Contains("Short Cutoff") Then mfShortCutoff = CType(colList.Item("Short Cutoff"), Single)
            If colList.Contains("Ingore Samples") Then mnIgnoreSamples = CType(colList.Item("Ingore Samples"), Integer)
            If colList.Contains("Cluster Method") Then Me.mnClusterMethod = CType(CType(colList.Item("Cluster Method"), Integer), enuClusterMethod)
            If colList.Contains("Filter Type") Then mbTargetCutoff = CType(colList.Item("Filter Type"), Boolean)
            mdSettingsDate = Now
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' When running a Strategy in Batch Mode
    ''' </summary>
    Public Overrides Sub SetBlocks(ByVal sBaseStrategy As String, ByVal asBaseUniqueID() As String, ByVal asStrategy() As String, ByVal asUniqueID() As String, ByVal nIndex As Integer, ByVal bSaveSettings As Boolean)
        Dim sNativeInfo As String = String.Empty
        Dim sSourceUniqueID As String = msUniqueID
        Dim sSourceStrategyPath As String = msStrategyPath

        Try
            Dim sVBAScripts As New System.Collections.Generic.HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            Dim oConn As CADOConnection
            Dim sStrategy As String
            Dim sUniqueID As String
            Dim sPath As String
            Dim oIni As CIni

            ' Without a strategy array the base strategy is used with the ID taken from
            ' asBaseUniqueID at nIndex; otherwise both strategy and ID come from the other arrays
            ' at nIndex.
            If asStrategy Is Nothing Then
                sStrategy = sBaseStrategy
                sUniqueID = asBaseUniqueID(nIndex)
            Else
                sStrategy = asStrategy(nIndex)
                sUniqueID = asUniqueID(nIndex)
            End If

            ' Strategy files are found by name under the user application path, e.g. "Strat2"
            ' becomes the file Strat2.ots in its Strategies folder.
            sPath = modAppUtils.UserAppPath & "\Strategies\" & sStrategy & ".ots"

            ' >>> We change these temporarily to save settings in correct section of strategy
            msUniqueID = sUniqueID
            msStrategyPath = sPath

            oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;" & _
            "Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;" & _
            "Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;" & _
            "Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;" & _
            "Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;" & _
            "Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;" & _
            "Persist Security Info=False;Data Source=" & sPath, "")
            oConn.Open()
            ' Inputs are read from the other strategy; its settings follow through a CIni opened
            ' with an empty password.
            LoadInputs(oConn)

            oConn.Close()
            oConn.Dispose()

            oIni = New CIni(sPath, msUniqueID, "", Nothing)
            InitNetworks(sPath, oIni)
            ApplySettings(oIni, False)
            InitializeNetworksFromDB(oIni)
            oIni.Dispose()
            Dim sInputsName As String
            sInputsName = msVBARootName & "Input"

            ' Scripts are saved and compiled under the base strategy's name, even though the data
            ' was loaded from the other one.
            Compile(sBaseStrategy, True)
            ' Network tables are pulled into memory only when they will be saved, so SaveSettings
            ' can copy them into the base strategy.
            If bSaveSettings Then
                Dim bLongTablesFound As Boolean
                Dim bShortTablesFound As Boolean
                Dim bLongData, bShortData, bCluster, bDynamic As Boolean
                oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;" & _
                         "Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;" & _
                         "Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;" & _
                         "Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;" & _
                         "Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;" & _
                         "Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;" & _
                         "Persist Security Info=False;Data Source=" & Me.msStrategyPath)
                oConn.Open()
                Me.moLongNN.CheckNetworkExistance(oConn, Me.msUniqueID, bLongTablesFound, bShortTablesFound, bLongData, bShortData, bCluster, bDynamic)
                If bLongTablesFound Then
                    moLongNN.LoadDataTables(oConn, True, Me.msUniqueID, Me.mdtWihL, Me.mdtWhhL, Me.mdtWhoL, Me.mdtGridL, Me.mdtCertaintyL, Me.madtStatsL, Me.mdtRegressionL)
                End If
                If bShortTablesFound Then
                    moShortNN.LoadDataTables(oConn, False, Me.msUniqueID, Me.mdtWihS, Me.mdtWhhS, Me.mdtWhoS, Me.mdtGridS, Me.mdtCertaintyS, Me.madtStatsS, Me.mdtRegressionS)
                End If
                oConn.Close()
                oConn.Dispose()
            End If

            ' >>> We reassign for saving
            msUniqueID = sSourceUniqueID
            msStrategyPath = sSourceStrategyPath

            If bSaveSettings Then
                sPath = modAppUtils.UserAppPath & "\" & "Strategies\" & sBaseStrategy & ".ots"
                Me.DeleteSettings(sPath)
                Me.SaveSettings(sPath, True)
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally
            ' Restoring again in Finally keeps the fields right when an exception skips the
            ' restore above.
            msUniqueID = sSourceUniqueID
            msStrategyPath = sSourceStrategyPath
        End Try
    End Sub

#End Region

    '/////////////////////////////////////////////////////////////////////////////////////////////////////
    Public Overloads Overrides Sub Plot(ByVal sUniqueID As String, ByVal sName As String, ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal oSymbol As INSSymbol, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByVal oPlot As CSystemPlotExBase, ByVal oDisplaySettings As INSDisplaySettings, ByRef tSettings As TypeAnalyzeSettings)
        Dim sSig As String

        sSig = ""

    End Sub

    Public Overrides Sub ClickVote(ByVal nButton As Short, ByVal nShift As Short, ByVal sStrategyID As String, ByVal sBlockID As String, ByVal oDP As CNSDPBase, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As INSSymbol, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lRec As Integer, ByVal sStrategyPath As String)
        Dim sNativeInfo As String = String.Empty

        Try

            ' Left click with no modifier opens DoAssistant; left click with Shift (nShift = 1)
            ' runs the vote probe for the clicked record; other buttons and modifiers do nothing.
            If nButton = 1 And nShift = CShort(0) Then 'LEFT CLICK
                DoAssistant(oDP, oResult)
            ElseIf nButton = 1 And nShift = CShort(1) Then 'SHIFT LEFT CLICK
                DoVoteProbe(oDP, oSignals, lRec, oSymbol, oResult)
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Sub ClickTrack(ByVal nButton As Short, ByVal nShift As Short, ByVal sUniqueID As String, ByVal oDP As CNSDPBase, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tSettings As TypeAnalyzeSettings, ByVal sName As String, ByVal nType As enuTrackType)
    End Sub

#Region " Dispose "
    ''' <summary>
    ''' Deals with the disposing of the object
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dim sNativeInfo As String = String.Empty
        Try

            ' Only the two input tables and their DataSet are released here; the network tables
            ' and networks are not.
            If mdtNNInputs IsNot Nothing Then mdtNNInputs.Dispose()
            If mdtSystemParams IsNot Nothing Then mdtSystemParams.Dispose()
            If Not mdsData Is Nothing Then mdsData.Dispose()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub
#End Region

    '/////////////////////////////////////////////////////////////////////////////////////////////////////
    Public Overrides Sub Analyze(ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal bOptimize As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As INSSymbol, ByVal oResult As CVotingResultBase, ByRef oSignals As CVotingSignalsBase, ByRef anScoreLong() As Short, ByRef anScoreShort() As Short)
        ' Runs one stage of the training cycle or scores the data, depending on tSettings.nPass.
        Dim sNativeInfo As String = String.Empty
        Try
            Dim oPass As enuNeuralNetworkPass
            Dim sKey As String
            Dim bInMemory As Boolean

            ' >>> At this point the period is no longer changed
            oPass = tSettings.nPass

            ' go to optimize stage if we do not want to collect data or retrain
            If Not mbCollect AndAlso Not mbRetrain And oPass = enuNeuralNetworkPass.enuAnalyze Then
                oPass = enuNeuralNetworkPass.enuAnalyze
            End If

            ' Nothing runs with fewer than two inputs; with enough inputs any pass runs when
            ' collecting or retraining, and otherwise only the analyze pass.
            If mcolInputs.Count >= 2 And ((mbCollect Or mbRetrain) Or oPass = enuNeuralNetworkPass.enuAnalyze) Then

                ' The passes are driven by the caller in order: initialize collection, train per
                ' symbol, collect data per symbol, then finalize, which calls Train; the analyze
                ' pass scores.
                Select Case oPass
                    Case enuNeuralNetworkPass.enuCollectDataInitialize
                        InitializeDataCollection()
                    Case enuNeuralNetworkPass.enuTrainPerSymbol
                        TrainPerSymbol(oSymbol)
                    Case enuNeuralNetworkPass.enuCollectData ' Optimize
                        PerformDataCollection(oDP, lStartRec, lNumRec, tSettings, oSymbol, oResult, oSignals)
                    Case enuNeuralNetworkPass.enuCollectDataFinalize
                        Train()
                    Case enuNeuralNetworkPass.enuAnalyze
                        ' Caching only applies when no voting signals are passed, since the scores
                        ' then do not depend on signals.
                        If oSignals Is Nothing Then ' >>> Called from Analyze and not Vote, check if score is already cached
                            ' Example: data for symbol "XYZ" with periodicity value 3 and
                            ' compression 5 gives the key "XYZ;3;5" (CStr of an enum yields its
                            ' number).
                            sKey = oDP.Symbol & ";" & CStr(nPeriodicity) & ";" & nCompression.ToString
                            ' A cached entry counts only when all three dictionaries hold the key
                            ' and the stored last date equals the date of the bar at lNumRec - 1;
                            ' a new bar changes that date and forces a fresh Score.
                            bInMemory = (mcolLongNNScoreValues.ContainsKey(sKey) AndAlso mcolShortNNScoreValues.ContainsKey(sKey) AndAlso _
                                         mcolNNScoreLastDate.ContainsKey(sKey) AndAlso mcolNNScoreLastDate(sKey) = oDP.Date(lNumRec - 1))
                            If bInMemory Then ' >>> Get score from cache
                                anScoreLong = mcolLongNNScoreValues.Item(sKey)
                                anScoreShort = mcolShortNNScoreValues.Item(sKey)
                            End If
                        End If

                        If Not bInMemory Then ' >>> No cache use, then get score
                            ' Score fills both score arrays through ByRef; the four zeros and
                            ' Nothing stand for the probe arguments, which are only used by
                            ' DoVoteProbe.
                            Score(oDP, lStartRec, lNumRec, tSettings, oSignals, nPeriodicity, oSymbol, 0, 0, 0, Nothing, anScoreLong, anScoreShort)

                            If oSignals Is Nothing Then ' >>> Called from Analyze and not Vote
                                ' Older entries for the key are removed before Add, since
                                ' Dictionary.Add throws on a duplicate key.
                                If mcolLongNNScoreValues.ContainsKey(sKey) Then mcolLongNNScoreValues.Remove(sKey)
                                mcolLongNNScoreValues.Add(sKey, anScoreLong)
                                If mcolShortNNScoreValues.ContainsKey(sKey) Then mcolShortNNScoreValues.Remove(sKey)
                                mcolShortNNScoreValues.Add(sKey, anScoreShort)
                                If mcolNNScoreLastDate.ContainsKey(sKey) Then mcolNNScoreLastDate.Remove(sKey)
                                mcolNNScoreLastDate.Add(sKey, oDP.Date(lNumRec - 1))
                            End If
                        End If
                End Select
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub


    Public Overrides ReadOnly Property VBAScriptNotifyName() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' Scripts are notified under the same fixed name the block shows, "NN Score".
                Return Name()
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    '/////////////////////////////////////////////////////////////////////////////////////////////////////
    Public Overrides ReadOnly Property VBAScriptNotifyPriority() As enumNotifyPriority
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return enumNotifyPriority.enuLowest
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    '/////////////////////////////////////////////////////////////////////////////////////////////////////
    Public Overrides Sub VBAScriptDeleted(ByVal nType As enumVBAScriptType, ByVal sProgID As String)
    End Sub

    '/////////////////////////////////////////////////////////////////////////////////////////////////////
    Public Overrides Sub VBAScriptChanged(ByRef anType() As enumVBAScriptType, ByRef asProgID() As String)
    End Sub

    '/////////////////////////////////////////////////////////////////////////////////////////////////////
    Public Overrides Sub VBAScriptChangedFinalCall()
    End Sub

#Region " Initialization "

    '/////////////////////////////////////////////////////////////////////////////////////////////////////
    Private Sub ApplySettings(ByVal oIni As CIni, ByVal bInitStops As Boolean)
        ' bInitStops is passed through to InitStops; the constructors pass False and LoadSettings
        ' and SaveSettings pass True.
        InitStops(oIni, Me.msStrategyPath, Me.moTradePlans, Me.moStops, Me.moStopNBar, Me.moStopNPP, Me.mbTradePlan, bInitStops)

        ' mcolInputs is rebuilt from the current contents of the two input tables, so those tables
        ' must be loaded before this call.
        InitInputs(mdtNNInputs, mdtSystemParams, OSUtility.enuAIType.eNeuralNet, False, mcolInputs)

        Dim fScoreCutoff As Single
        ' An older single "ScoreCutoff" value, default 0, becomes the default for both the long
        ' and the short cutoff when they are not stored on their own.
        fScoreCutoff = oIni.LoadData("ScoreCutoff", "Value", CDbl(0))
        mfLongCutoff = oIni.LoadData("LongCutoff", "Value", fScoreCutoff)
        mfShortCutoff = oIni.LoadData("ShortCutoff", "Value", fScoreCutoff)
        mbTargetCutoff = oIni.LoadData("TargetCutoff", "Value", False)
        ' A multiplier of 1 leaves cutoff-mode predictions unscaled (see AssignScore).
        mfTickMultiplier = oIni.LoadData("Settings", "TickMultiplier", 1)

        mbRetrain = oIni.LoadData("Train", "Value", True)
        mbCollect = oIni.LoadData("Samples", "Collect", False)
        mnTargetType = CType(oIni.LoadData("TargetType", "Value", 0), CNeuralNetwork.enuTargetType)

        ' Defaults give an empty date range (start today, end at the default date literal), the
        ' same reset InitializeDataCollection uses.
        mdTrainDateStart = oIni.LoadData("Samples", "StartDate", Today())
        mdTrainDateEnd = oIni.LoadData("Samples", "EndDate", #1/1/1970#)

        mbShowLongSettings = oIni.LoadData("Settings", "ShowLong", True)

        mfTargetParameter = oIni.LoadData("Settings", "TargetParameter", 20)
        msVBATargetLong = oIni.LoadData("Settings", "VBATargetLong", "")
        msVBATargetshort = oIni.LoadData("Settings", "VBATargetShort", "")

        Me.mnClusterMethod = CType(oIni.LoadData("Settings", "ClusterMethod", 0), enuClusterMethod)

    End Sub

    '/////////////////////////////////////////////////////////////////////////////////////////////////////
    Private Sub ValidateTables(ByVal oConn As CADOConnection)
        Dim bValid As Boolean

        ' Check schema of INPUT_TABLE
        bValid = True

        ' And is not short-circuit, so every field check runs even after one has failed; each
        ' check names the table, column, OLE DB type, size and two flags.
        bValid = bValid And oConn.FieldTypeCheck(msUniqueID & INPUTS_TABLE, "Number", OleDb.OleDbType.Integer, 0, True, False, Nothing)
        bValid = bValid And oConn.FieldTypeCheck(msUniqueID & INPUTS_TABLE, "Measurement", OleDb.OleDbType.WChar, 255, True, False, Nothing)
        bValid = bValid And oConn.FieldTypeCheck(msUniqueID & INPUTS_TABLE, "Symbol", OleDb.OleDbType.WChar, 255, True, False, Nothing)
        bValid = bValid And oConn.FieldTypeCheck(msUniqueID & INPUTS_TABLE, "Timeframe", OleDb.OleDbType.Integer, 0, True, False, Nothing)
        bValid = bValid And oConn.FieldTypeCheck(msUniqueID & INPUTS_TABLE, "Dynamic", OleDb.OleDbType.Boolean, 0, True, False, Nothing)
        bValid = bValid And oConn.FieldTypeCheck(msUniqueID & INPUTS_TABLE, "Tolerance", OleDb.OleDbType.Integer, 0, True, False, Nothing)
        bValid = bValid And oConn.FieldTypeCheck(msUniqueID & INPUTS_TABLE, "Signal", OleDb.OleDbType.Integer, 0, True, False, Nothing)
        bValid = bValid And oConn.FieldTypeCheck(msUniqueID & INPUTS_TABLE, "Type", OleDb.OleDbType.Integer, 0, True, False, Nothing)

        ' Number must be the only primary key column of the inputs table, and the table must have
        ' exactly eight columns, as CreateNNInputsTable defines them.
        bValid = bValid And oConn.PrimaryKeyCheck(msUniqueID & INPUTS_TABLE, New String() {"Number"})

        bValid = bValid And oConn.NumFieldCheck(msUniqueID & INPUTS_TABLE, 8)

        ' Check schema of SYSTEMPARAMS_TABLE
        bValid = bValid And oConn.FieldTypeCheck(msUniqueID & SYSTEMPARAMS_TABLE, "Number", OleDb.OleDbType.Integer, 0, True, False, Nothing)
        bValid = bValid And oConn.FieldTypeCheck(msUniqueID & SYSTEMPARAMS_TABLE, "Parameter", OleDb.OleDbType.Integer, 0, True, False, Nothing)
        bValid = bValid And oConn.FieldTypeCheck(msUniqueID & SYSTEMPARAMS_TABLE, "ParameterName", OleDb.OleDbType.WChar, 255, True, False, Nothing)
        bValid = bValid And oConn.FieldTypeCheck(msUniqueID & SYSTEMPARAMS_TABLE, "Value", OleDb.OleDbType.[Single], 0, True, False, Nothing)

        ' The parameter table is keyed by Number and Parameter together and must have exactly four
        ' columns, as CreateSystemParamsTable defines them.
        bValid = bValid And oConn.PrimaryKeyCheck(msUniqueID & SYSTEMPARAMS_TABLE, New String() {"Number", "Parameter"})

        bValid = bValid And oConn.NumFieldCheck(msUniqueID & SYSTEMPARAMS_TABLE, 4)

        If Not bValid Then
            ' The error is raised to LoadSettings, whose exception filter logs it, so the networks
            ' and settings of a mismatching file are not loaded.
            Err.Raise(-1, "CBlockScoring.ValidateTables", "The strategy database has an incorrect schema, and cannot be loaded!")
        End If
    End Sub

    Private Sub CreateAllTables(ByVal oConn As CADOConnection, ByVal oIni As CIni)
        ' Only missing tables are created; existing tables, and their rows, are left as they are.
        If Not oConn.TableExists(msUniqueID & INPUTS_TABLE) Then
            CreateNNInputsTable(oConn)
        End If

        If Not oConn.TableExists(msUniqueID & SYSTEMPARAMS_TABLE) Then
            CreateSystemParamsTable(oConn)
        End If
    End Sub

    ''' <summary>
    ''' Creates the sample table for one direction: Rec key, Symbol, Date, TargetDate, Target, one
    ''' float column per input and an integer Use column. With two inputs the columns are Rec,
    ''' Symbol, Date, TargetDate, Target, Input1, Input2, Use.
    ''' </summary>
    Private Sub CreateDataTable(ByVal nNumInputs As Integer, ByVal bLong As Boolean)
        Dim sSQL As String
        Dim nInput As Integer
        Dim oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;" & _
                "Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;" & _
                "Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;" & _
                "Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;" & _
                "Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;" & _
                "Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;" & _
                "Persist Security Info=False;Data Source=" & Me.msStrategyPath)
        Dim sTable As String
        sTable = msUniqueID & CStr(IIf(bLong, "_Data-L", "_Data-S"))
        sSQL = "CREATE TABLE [" & sTable
        sSQL &= "] ([Rec]                  INT NOT NULL, [Symbol]                TEXT(255) NOT NULL, [Date]                  DATE NOT NULL, [TargetDate]            DATE NOT NULL, [Target]                FLOAT NOT NULL, "

        ' nNumInputs comes from CountInputs for the direction, so long and short tables can have
        ' different numbers of input columns.
        For nInput = 1 To nNumInputs
            sSQL &= "[Input" & CStr(nInput) & "]   FLOAT NOT NULL, "
        Next nInput
        sSQL &= "[Use]   INT NOT NULL, "
        sSQL &= "Primary Key ([Rec]))"
        oConn.Open()
        oConn.ExecuteNonQuery(sSQL)
        oConn.Close()
        oConn = Nothing
    End Sub

    '/////////////////////////////////////////////////////////////////////////////////////////////////////
    Private Sub CreateNNInputsTable(ByVal oConn As CADOConnection)
        Dim sSQL As String

        ' The eight columns created here are the ones ValidateTables checks field by field.
        sSQL = "CREATE TABLE [" & Me.msUniqueID & "_NNInputs] ([Number]             INT NOT NULL, [Measurement]         TEXT(255) NOT NULL, [Symbol]              TEXT(255) NOT NULL, [Timeframe]           INT NOT NULL, [Dynamic]             BIT NOT NULL, [Tolerance]           INT NOT NULL, [Signal]              INT NOT NULL, [Type]                INT NOT NULL, Primary Key ([Number]))"
        oConn.ExecuteNonQuery(sSQL)
    End Sub

    '**********************************************************************************************************
    Private Sub CreateSystemParamsTable(ByVal oConn As CADOConnection)
        Dim sSQL As String

        ' Number and Parameter form the composite primary key, matching the order used when the
        ' table is read and saved.
        sSQL = "CREATE TABLE [" & Me.msUniqueID & "_SystemParams] ([Number]             INT NOT NULL, [Parameter]           INT NOT NULL, [ParameterName]       TEXT(255) NOT NULL, [Value]               SINGLE NOT NULL, Primary Key ([Number], [Parameter]))"
        oConn.ExecuteNonQuery(sSQL)
    End Sub

    '/////////////////////////////////////////////////////////////////////////////////////////////////////
    Private Sub AddInputParameter(ByVal oConnection As CADOConnection, ByVal oIndicator As INSPlottable, ByVal sName As String)
        Dim sSQL As String
        Dim nParam As Integer
        Dim fValue As Single

        ' Existing rows for the name are deleted first, so calling this twice for one indicator
        ' leaves one set of rows; SQLFixup prepares the name for the SQL literal.
        sSQL = "DELETE FROM [" & Me.msUniqueID & "_Parameters] WHERE [Name]='" & SQLFixup(sName) & "'"
        oConnection.ExecuteNonQuery(sSQL)

        ' One row per indicator parameter, indexed from 0; NumericToUS writes the value in
        ' invariant number format so the SQL parses on any locale.
        For nParam = 0 To oIndicator.NumParameters - 1
            fValue = oIndicator.ParameterValue(CShort(nParam))
            sSQL = "INSERT INTO [" & Me.msUniqueID & "_Parameters] ([Name], [Parameter], [ParameterName], [Value]) VALUES ('" & SQLFixup(sName) & "', " & CStr(nParam) & ", '" & SQLFixup(CType(oIndicator, CPlottableBase).ParameterName(CShort(nParam))) & "', " & NumericToUS(fValue) & ")"
            oConnection.ExecuteNonQuery(sSQL)
        Next nParam
    End Sub

    Private Sub LoadInputs(ByVal oConnection As CADOConnection)
        ' Old tables and the DataSet are released before the new ones replace them.
        If mdtNNInputs IsNot Nothing Then mdtNNInputs.Dispose()
        If mdtSystemParams IsNot Nothing Then mdtSystemParams.Dispose()
        If Not mdsData Is Nothing Then mdsData.Dispose()

        ' Rows are read ordered by Number (and then Parameter), the same order the save methods
        ' use.
        mdtNNInputs = oConnection.GetDataTable("SELECT * FROM [" & Me.msUniqueID & "_NNInputs] ORDER BY Number ASC", Me.msUniqueID & INPUTS_TABLE)
        mdtSystemParams = oConnection.GetDataTable("SELECT * FROM [" & Me.msUniqueID & "_SystemParams] ORDER BY Number ASC, Parameter ASC", Me.msUniqueID & SYSTEMPARAMS_TABLE)

        ' ConnectTables links the tables on Number, the same way the deserializing constructor
        ' rebuilds the DataSet.
        mdsData = CADOConnection.ConnectTables("Parameters", mdtNNInputs, "Number", mdtSystemParams, "Number")
    End Sub

#End Region

#Region " Neural Networks Setup "

    '/////////////////////////////////////////////////////////////////////////////////////////////////////
    Private Sub InitNetworks(ByVal sPath As String, ByVal oIni As CIni)
        ' Existing templates are kept and only get their path and settings refreshed; the path is
        ' always msStrategyPath.
        If moLongNN Is Nothing Then
            moLongNN = New CNeuralNetwork
        End If
        moLongNN.Path = msStrategyPath
        LoadINISettings(moLongNN, oIni, True)

        If moShortNN Is Nothing Then
            moShortNN = New CNeuralNetwork
        End If
        moShortNN.Path = msStrategyPath
        LoadINISettings(moShortNN, oIni, False)
    End Sub
    '**********************************************************************************************************
    Public Sub LoadINISettings(ByRef oNN As CNeuralNetwork, ByVal oIni As CIni, ByVal bLong As Boolean)
        Dim sNativeInfo As String = String.Empty
        Try
            Dim sNN As String

            sNN = CStr(IIf(bLong, "Long", "Short"))

            oNN.Automatic = oIni.LoadData("Settings", "Automatic" & sNN, True)
            oNN.Inputs = CShort(oIni.LoadData("Settings", "Inputs" & sNN, 0))
            oNN.ExtraLayer = oIni.LoadData("Settings", "ExtraLayer" & sNN, False)
            oNN.TransferFunction = CType(oIni.LoadData("Settings", "TransferFunction" & sNN, 0), CNeuralNetwork.enuTransferFunction)
            oNN.HiddenNeurons = CShort(oIni.LoadData("Settings", "HiddenNeurons" & sNN, 10))
            oNN.HiddenNeuronsTwo = CShort(oIni.LoadData("Settings", "HiddenNeuronsExtra" & sNN, 10))
            oNN.MaxSamples = oIni.LoadData("Settings", "MaxSamples" & sNN, 1000)
            oNN.Adaptive = oIni.LoadData("Settings", "Adaptive" & sNN, True)
            oNN.LearningRate = CSng(oIni.LoadData("Settings", "LearningRate" & sNN, CDbl(0.005)))
            oNN.Momentum = CSng(oIni.LoadData("Settings", "Momentum" & sNN, CDbl(0.75)))
            oNN.MaxError = CSng(oIni.LoadData("Settings", "MaxError" & sNN, 5))
            ' OutlierStDev and everything after it use keys without a direction suffix, so the
            ' long and short networks always get the same values for these.
            oNN.OutlierStDev = CSng(oIni.LoadData("Settings", "OutlierStDev", 5))
            oNN.Epochs = oIni.LoadData("Convergence", "Epochs", 300)
            oNN.Precision = oIni.LoadData("Convergence", "Precision", 1)
            oNN.Validation = oIni.LoadData("Convergence", "Validation", False)
            oNN.ValidationSamples = CSng(oIni.LoadData("Convergence", "ValidationSamples", 10))
            oNN.Generalization = oIni.LoadData("Convergence", "Generalization", False)
            oNN.GeneralizationSamples = CSng(oIni.LoadData("Convergence", "GeneralizationSamples", 10))

            oNN.TrainFor = CType(oIni.LoadData("Settings", "TrainFor", 0), CNeuralNetwork.enuTrainFor)
            oNN.BackTest = oIni.LoadData("TrainPeriod", "BackTest", True)
            oNN.BarsPriorTo = oIni.LoadData("TrainPeriod", "NumBars", 1000)
            oNN.LastDate = oIni.LoadData("TrainPeriod", "LastDate", Today)
            oNN.Global = oIni.LoadData("Settings", "Global", True)
            oNN.Dynamic = oIni.LoadData("Settings", "Dynamic", False)
            oNN.DynamicStep = CType(oIni.LoadData("Settings", "DynamicStep", 3), CNeuralNetwork.enuDynamicStepType)
            oNN.Cluster = oIni.LoadData("Settings", "Cluster", False)

            oNN.NumIndividuals = oIni.LoadData("Settings", "NumIndividuals", 10)
            oNN.WarmUp = oIni.LoadData("Preprocessing", "WarmUp", 50)
            oNN.Discretize = oIni.LoadData("Preprocessing", "Discretize", False)
            oNN.NumBins = CShort(oIni.LoadData("Preprocessing", "NumBins", 10))
            oNN.DataMining = oIni.LoadData("Preprocessing", "DataMining", False)
            oNN.RescaleMethod = CType(oIni.LoadData("Preprocessing", "RescaleMethod", 1), CNeuralNetwork.enuRescaleMethod)
            oNN.SamplesOutOfRange = oIni.LoadData("Preprocessing", "RescalingRange", 10)
            oNN.Manual = oIni.LoadData("Settings", "Manual", False)

            ' These three lines are here, even though there's no visible Selected Symbol and Date
            ' in the current Neural Network Blocks. The following lines of
            ' code should not be run while opening the AI settings form, so they are
            ' inside the Try - Catch statement in LoadINISettings()
            If oNN.Global = False Then
                msSelectedSymbol = oIni.LoadData("Settings", "ShowSymbol", "")
            End If
            If oNN.Dynamic = True Then
                mdSelectedDate = oIni.LoadData("Settings", "ShowDate", #1/1/1970#)
            End If
            If oNN.Cluster = True Then
                mnSelectedIndividual = oIni.LoadData("Settings", "ShowIndividual", 0)
            End If

            ' These block fields are set on every call, so the second call (short network) wins;
            ' both read the same keys, so the result is the same.
            mnIgnoreSamples = oIni.LoadData("Settings", "IgnoreNewSamples", 0)
            mbLogScore = oIni.LoadData("Settings", "LogScore", False)
            msVBATargetLong = oIni.LoadData("Settings", "VBATargetLong", "")
            msVBATargetshort = oIni.LoadData("Settings", "VBATargetShort", "")
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

    '/////////////////////////////////////////////////////////////////////////////////////////////////////
    Friend Sub SaveINISettings(ByVal oIni As CIni)
        'Stops
        modAIUtils.SaveStop(oIni, moStopNBar)
        modAIUtils.SaveStop(oIni, moStopNPP)

        oIni.SaveData("LongCutoff", "Value", mfLongCutoff)
        oIni.SaveData("ShortCutoff", "Value", mfShortCutoff)
        oIni.SaveData("TargetCutoff", "Value", mbTargetCutoff)

        oIni.SaveData("Settings", "TickMultiplier", mfTickMultiplier)

        oIni.SaveData("Train", "Value", mbRetrain)
        oIni.SaveData("Samples", "Collect", mbCollect)
        oIni.SaveData("TargetType", "Value", CInt(mnTargetType))
        oIni.SaveData("Samples", "StartDate", mdTrainDateStart)
        oIni.SaveData("Samples", "EndDate", mdTrainDateEnd)

        oIni.SaveData("Settings", "ShowLong", mbShowLongSettings)
        ' A Nothing symbol is stored as an empty string so the INI always gets a value.
        oIni.SaveData("Settings", "ShowSymbol", CStr(IIf(msSelectedSymbol Is Nothing, "", msSelectedSymbol)))

        oIni.SaveData("Settings", "ShowDate", mdSelectedDate)
        oIni.SaveData("Settings", "ShowIndividual", mnSelectedIndividual)

        oIni.SaveData("Settings", "IgnoreNewSamples", mnIgnoreSamples)

        oIni.SaveData("Settings", "TargetParameter", mfTargetParameter)

        oIni.SaveData("Settings", "AutomaticLong", moLongNN.Automatic)
        oIni.SaveData("Settings", "AutomaticShort", moShortNN.Automatic)

        ' TrainFor is stored once from the long network; after a reload both templates carry this
        ' value, and CountSamples and Score read it from them.
        oIni.SaveData("Settings", "TrainFor", CInt(moLongNN.TrainFor))

        oIni.SaveData("Settings", "InputsLong", CInt(moLongNN.Inputs))
        oIni.SaveData("Settings", "InputsShort", CInt(moShortNN.Inputs))
        oIni.SaveData("Settings", "ExtraLayerLong", moLongNN.ExtraLayer)
        oIni.SaveData("Settings", "ExtraLayerShort", moShortNN.ExtraLayer)

        oIni.SaveData("Settings", "TransferFunctionLong", CInt(moLongNN.TransferFunction))
        oIni.SaveData("Settings", "TransferFunctionShort", CInt(moShortNN.TransferFunction))
        oIni.SaveData("Settings", "HiddenNeuronsLong", CInt(moLongNN.HiddenNeurons))
        oIni.SaveData("Settings", "HiddenNeuronsShort", CInt(moShortNN.HiddenNeurons))
        oIni.SaveData("Settings", "HiddenNeuronsExtraLong", CInt(moLongNN.HiddenNeuronsTwo))
        oIni.SaveData("Settings", "HiddenNeuronsExtraShort", CInt(moShortNN.HiddenNeuronsTwo))
        oIni.SaveData("Settings", "MaxSamplesLong", moLongNN.MaxSamples)
        oIni.SaveData("Settings", "MaxSamplesShort", moShortNN.MaxSamples)
        oIni.SaveData("Settings", "LearningRateLong", moLongNN.LearningRate)
        oIni.SaveData("Settings", "AdaptiveLong", moLongNN.Adaptive)
        oIni.SaveData("Settings", "AdaptiveShort", moShortNN.Adaptive)
        oIni.SaveData("Settings", "LearningRateShort", moShortNN.LearningRate)
        oIni.SaveData("Settings", "MomentumLong", moLongNN.Momentum)
        oIni.SaveData("Settings", "MomentumShort", moShortNN.Momentum)
        oIni.SaveData("Settings", "MaxErrorLong", moLongNN.MaxError)
        oIni.SaveData("Settings", "OutlierStDev", moLongNN.OutlierStDev)
        oIni.SaveData("Settings", "MaxErrorShort", moShortNN.MaxError)

        oIni.SaveData("Convergence", "Epochs", moLongNN.Epochs)

        oIni.SaveData("Convergence", "Precision", moLongNN.Precision)

        oIni.SaveData("Convergence", "Validation", moLongNN.Validation)
        oIni.SaveData("Convergence", "ValidationSamples", moLongNN.ValidationSamples)

        oIni.SaveData("Convergence", "Generalization", moLongNN.Generalization)
        oIni.SaveData("Convergence", "GeneralizationSamples", moLongNN.GeneralizationSamples)

        oIni.SaveData("TrainPeriod", "BackTest", moLongNN.BackTest)
        oIni.SaveData("TrainPeriod", "NumBars", moLongNN.BarsPriorTo)
        oIni.SaveData("TrainPeriod", "LastDate", moLongNN.LastDate)

        oIni.SaveData("Settings", "Global", moLongNN.Global)
        oIni.SaveData("Settings", "Dynamic", moLongNN.Dynamic)
        oIni.SaveData("Settings", "DynamicStep", CInt(moLongNN.DynamicStep))
        oIni.SaveData("Settings", "Cluster", moLongNN.Cluster)
        oIni.SaveData("Settings", "NumIndividuals", moLongNN.NumIndividuals)

        oIni.SaveData("Preprocessing", "WarmUp", moLongNN.WarmUp)
        oIni.SaveData("Preprocessing", "Discretize", moLongNN.Discretize)
        oIni.SaveData("Preprocessing", "NumBins", CInt(moLongNN.NumBins))
        oIni.SaveData("Preprocessing", "DataMining", moLongNN.DataMining)
        oIni.SaveData("Preprocessing", "RescaleMethod", CInt(moLongNN.RescaleMethod))
        oIni.SaveData("Preprocessing", "RescalingRange", moLongNN.SamplesOutOfRange)

        oIni.SaveData("Settings", "LogScore", mbLogScore)
        oIni.SaveData("Settings", "VBATargetLong", msVBATargetLong)
        oIni.SaveData("Settings", "VBATargetShort", msVBATargetshort)

        oIni.SaveData("Settings", "ClusterMethod", CInt(Me.mnClusterMethod))

        ' The settings date is written last, after all the settings it dates.
        oIni.SaveData("General", "SettingsDate", Me.mdSettingsDate)
    End Sub

    Private Sub CopyNetworks(ByVal oConn As CADOConnection)
        Dim sSQL As String
        ' Table names are built as "SELECT * FROM [" + ID + suffix + "] ORDER BY ..." plus the
        ' EditOrderStatement suffix for the direction, the same queries GetObjectData reads with.
        Dim sSqlSelect As String = "SELECT * FROM [" & msUniqueID
        Dim sSqlOrderASCID As String = "] ORDER BY ID ASC"
        Dim sSqlOrderEpochASC As String = "] ORDER BY Epoch ASC"
        Dim oDT As DataTable

        'Resave Long networks 
        If mdtWihL IsNot Nothing Then
            oConn.Open()
            moLongNN.CreateAllTables(oConn, True, Me.msUniqueID)
            oConn.Close()
            sSQL = sSqlSelect & "_Winputhidden-L" & sSqlOrderASCID & EditOrderStatement(True)
            oDT = CADOConnection.CopyAdd(Me.mdtWihL)
            ' Update runs after the connection has been closed again; it is passed the copy made
            ' by CopyAdd and the SELECT that names the target table.
            oConn.Update(oDT, sSQL)
            If Not oDT Is Nothing Then
                oDT.Dispose()
                oDT = Nothing
            End If
        End If

        'Resave Short networks
        If mdtWihS IsNot Nothing Then
            oConn.Open()
            moShortNN.CreateAllTables(oConn, False, Me.msUniqueID)
            oConn.Close()
            sSQL = sSqlSelect & "_Winputhidden-S" & sSqlOrderASCID & EditOrderStatement(False)
            oDT = CADOConnection.CopyAdd(Me.mdtWihS)
            oConn.Update(oDT, sSQL)
            If Not oDT Is Nothing Then
                oDT.Dispose()
                oDT = Nothing
            End If
        End If

        If mdtWhhL IsNot Nothing Then
            sSQL = sSqlSelect & "_Whiddenhidden-L" & sSqlOrderASCID & EditOrderStatement(True)
            oDT = CADOConnection.CopyAdd(Me.mdtWhhL)
            oConn.Update(oDT, sSQL)
            If Not oDT Is Nothing Then
                oDT.Dispose()
                oDT = Nothing
            End If
        End If
        If mdtWhhS IsNot Nothing Then
            sSQL = sSqlSelect & "_Whiddenhidden-S" & sSqlOrderASCID & EditOrderStatement(False)
            oDT = CADOConnection.CopyAdd(Me.mdtWhhS)
            oConn.Update(oDT, sSQL)
            If Not oDT Is Nothing Then
                oDT.Dispose()
                oDT = Nothing
            End If
        End If

        If mdtWhoL IsNot Nothing Then
            sSQL = sSqlSelect & "_Whiddenoutput-L" & sSqlOrderASCID & EditOrderStatement(True)
            oDT = CADOConnection.CopyAdd(Me.mdtWhoL)
            oConn.Update(oDT, sSQL)
            If Not oDT Is Nothing Then
                oDT.Dispose()
                oDT = Nothing
            End If
        End If

        If mdtWhoS IsNot Nothing Then
            sSQL = sSqlSelect & "_Whiddenoutput-S" & sSqlOrderASCID & EditOrderStatement(False)
            oDT = CADOConnection.CopyAdd(Me.mdtWhoS)
            oConn.Update(oDT, sSQL)
            If Not oDT Is Nothing Then
                oDT.Dispose()
                oDT = Nothing
            End If
        End If

        If mdtGridL IsNot Nothing Then
            sSQL = sSqlSelect & "_Grid-L" & sSqlOrderASCID & EditOrderStatement(True)
            oDT = CADOConnection.CopyAdd(Me.mdtGridL)
            oConn.Update(oDT, sSQL)
            If Not oDT Is Nothing Then
                oDT.Dispose()
                oDT = Nothing
            End If
        End If

        If mdtGridS IsNot Nothing Then
            sSQL = sSqlSelect & "_Grid-S" & sSqlOrderASCID & EditOrderStatement(False)
            oDT = CADOConnection.CopyAdd(Me.mdtGridS)
            oConn.Update(oDT, sSQL)
            If Not oDT Is Nothing Then
                oDT.Dispose()
                oDT = Nothing
            End If
        End If

        ' Certainty tables are matched by Epoch order, as they were read.
        If mdtCertaintyL IsNot Nothing Then
            sSQL = sSqlSelect & "_Certainty-L" & sSqlOrderEpochASC & EditOrderStatement(True)
            oDT = CADOConnection.CopyAdd(Me.mdtCertaintyL)
            oConn.Update(oDT, sSQL)
            If Not oDT Is Nothing Then
                oDT.Dispose()
                oDT = Nothing
            End If
        End If
        If mdtCertaintyS IsNot Nothing Then
            sSQL = sSqlSelect & "_Certainty-S" & sSqlOrderEpochASC & EditOrderStatement(False)
            oDT = CADOConnection.CopyAdd(Me.mdtCertaintyS)
            oConn.Update(oDT, sSQL)
            If Not oDT Is Nothing Then
                oDT.Dispose()
                oDT = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds the extra sort columns each network layout stores: ", Symbol ASC" for non-global
    ''' networks, ", Date ASC" for dynamic ones and ", Individual" for clusters. A non-global
    ''' dynamic clustered network gives ", Symbol ASC, Date ASC, Individual"; a global, static,
    ''' single network gives "".
    ''' </summary>
    Private Function EditOrderStatement(ByVal bLong As Boolean) As String
        EditOrderStatement = ""
        If bLong Then
            If Not moLongNN.Global Then EditOrderStatement &= ", Symbol ASC"
            If moLongNN.Dynamic Then EditOrderStatement &= ", Date ASC"
            If moLongNN.Cluster Then EditOrderStatement &= ", Individual"
        Else
            If Not moShortNN.Global Then EditOrderStatement &= ", Symbol ASC"
            If moShortNN.Dynamic Then EditOrderStatement &= ", Date ASC"
            If moShortNN.Cluster Then EditOrderStatement &= ", Individual"
        End If
    End Function

    ''' <summary>
    ''' Returns True only when the direction is trained but its sample table does not exist yet
    ''' (nSamples = 0), which PerformDataCollection takes as the signal to create the table. It
    ''' returns False with nSamples = 0 for a direction not trained, and False with the row count
    ''' when the table exists.
    ''' </summary>
    Private Function CountSamples(ByVal bLong As Boolean, ByRef nSamples As Integer) As Boolean
        Dim sSQL As String
        Dim oRes As dao.Recordset
        Dim sTable As String

        ' To handle batch mode, samples are no longer collected into the BMode mirror
        If bLong Then
            ' Both directions test the long template's TrainFor: a long-only setting skips the
            ' short count and a short-only setting skips the long count.
            If moLongNN.TrainFor = CNeuralNetwork.enuTrainFor.enuShort Then
                nSamples = 0
                Return False
            Else
                sTable = Me.msUniqueID & "_Data-L"
            End If
        Else
            If moLongNN.TrainFor = CNeuralNetwork.enuTrainFor.enuLong Then
                nSamples = 0
                Return False
            Else
                sTable = Me.msUniqueID & "_Data-S"
            End If
        End If

        Dim oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;" & _
            "Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;" & _
            "Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;" & _
            "Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;" & _
            "Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;" & _
            "Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;" & _
            "Persist Security Info=False;Data Source=" & Me.msStrategyPath)

        Dim bTableExists As Boolean
        oConn.Open()
        bTableExists = oConn.TableExists(sTable)
        oConn.Close()
        oConn.Dispose()

        If Not bTableExists Then
            nSamples = 0
            Return True
        End If

        ' The row count is read through DAO on a separate database handle, after the ADO
        ' connection above has been closed.
        Dim oDB As dao.Database = goDBEngine.OpenDatabase(msStrategyPath, False, False)
        sSQL = "SELECT COUNT(*) AS RecNum FROM [" & sTable & "]"
        oRes = oDB.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenDynaset)
        nSamples = CInt(oRes.Fields("RecNum").Value)
        oRes.Close()
        oDB.Close()

        CountSamples = False
    End Function

    '*****************************************************************************************************************
    Private Sub RemoveEmptyTables()
        ' Empty sample tables for both directions are dropped, so the next collection recreates
        ' them with the current input count.
        Me.RemoveEmptyDataTable(True)
        Me.RemoveEmptyDataTable(False)
    End Sub

    '/////////////////////////////////////////////////////////////////////////////////////////////////////
    Private Sub RemoveEmptyDataTable(ByVal bLong As Boolean)
        Dim nNumSamples As Integer
        Dim sTableName As String
        Dim bTableExists As Boolean

        sTableName = Me.msUniqueID & CStr(IIf(bLong, "_Data-L", "_Data-S"))

        Dim oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;" & _
            "Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;" & _
            "Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;" & _
            "Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;" & _
            "Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;" & _
            "Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;" & _
            "Persist Security Info=False;Data Source=" & Me.msStrategyPath)

        oConn.Open()
        bTableExists = oConn.TableExists(sTableName)
        oConn.Close()

        If bTableExists Then
            ' The count comes from CountSamples, which reports 0 for a direction not trained; a
            ' table for such a direction is dropped even when it holds rows.
            CountSamples(bLong, nNumSamples)
            If nNumSamples <= 0 Then
                oConn.Open()
                oConn.ExecuteNonQuery("DROP TABLE [" & sTableName & "]")
                oConn.Close()
            End If
        End If
    End Sub

    ''' <summary>
    ''' For dynamic networks, splits the training range into windows at each step boundary (day,
    ''' week, month, quarter, half year, year) and records one empty window per boundary in matNN.
    ''' Nothing happens for an empty data source, a static network, or when the training start is
    ''' not before its end.
    ''' </summary>
    Private Sub InitializeDynamicBoundaries(ByVal oDP As CNSDPBase)
        Dim bNewUpdate As Boolean
        Dim nNewNNIndex As Integer = 0

        If oDP.NumRec > 0 AndAlso Me.moLongNN.Dynamic AndAlso mdTrainDateStart < mdTrainDateEnd Then
            Dim dCurrent As Date = mdTrainDateStart
            Dim dNextUpdate As Date
            ' The loop runs up to the trade date after the last bar, so a boundary falling right
            ' after the last bar also gets a window.
            Dim dLastDate As Date = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).NextTradeDate(oDP.Date(oDP.NumRec - 1))

            ' If the windows already in matNN cover the whole training range nothing is rebuilt;
            ' if they start earlier than the range, the walk starts at their start instead.
            If Not matNN Is Nothing AndAlso matNN.Length > 0 AndAlso matNN(0).StartDataCollection <> Nothing Then
                If matNN(0).StartDataCollection <= mdTrainDateStart AndAlso matNN(matNN.Length - 1).EndAnalysis >= mdTrainDateEnd Then
                    Exit Sub
                ElseIf mdTrainDateStart > matNN(0).StartDataCollection AndAlso matNN(0).StartDataCollection <> Nothing Then
                    dCurrent = matNN(0).StartDataCollection
                End If
            End If

            While dCurrent < dLastDate
                dNextUpdate = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).NextTradeDate(dCurrent)
                ' A boundary is detected by a drop in a date part: weekly when the weekday number
                ' falls (Friday = 5 followed by Monday = 1), monthly when the day of month falls
                ' (day 31 followed by day 1), quarterly and half-yearly when the day falls into
                ' one of the listed months, yearly when the year increases.
                Select Case Me.moLongNN.DynamicStep
                    Case CNeuralNetwork.enuDynamicStepType.enuDaily
                        bNewUpdate = dCurrent.DayOfYear <> dNextUpdate.DayOfYear
                    Case CNeuralNetwork.enuDynamicStepType.enuWeekly
                        bNewUpdate = dCurrent.DayOfWeek > dNextUpdate.DayOfWeek
                    Case CNeuralNetwork.enuDynamicStepType.enuMonthly
                        bNewUpdate = dCurrent.Day > dNextUpdate.Day
                    Case CNeuralNetwork.enuDynamicStepType.enuQuarterly
                        bNewUpdate = (dCurrent.Day > dNextUpdate.Day And (dNextUpdate.Month = 1 Or dNextUpdate.Month = 4 Or dNextUpdate.Month = 7 Or dNextUpdate.Month = 10))
                    Case CNeuralNetwork.enuDynamicStepType.enuBiyearly
                        bNewUpdate = (dCurrent.Day > dNextUpdate.Day And (dNextUpdate.Month = 1 Or dNextUpdate.Month = 7))
                    Case CNeuralNetwork.enuDynamicStepType.enuYearly
                        bNewUpdate = dCurrent.Year < dNextUpdate.Year
                End Select

                If bNewUpdate Then
                    ReDim Preserve Me.matNN(nNewNNIndex)
                    matNN(nNewNNIndex) = New CDynamicClusterNetwork()
                    Dim nStartRec As Integer = oDP.FindRecordByDate(dNextUpdate)

                    ' A window collects from BarsPriorTo records before the boundary, clamped at
                    ' record 0: with BarsPriorTo 1000 a boundary at record 1200 starts at record
                    ' 200, one at record 300 starts at record 0.
                    matNN(nNewNNIndex).StartDataCollection = oDP.Date(Math.Max(nStartRec - Me.moLongNN.BarsPriorTo, 0))
                    matNN(nNewNNIndex).EndDataCollection = dNextUpdate
                    matNN(nNewNNIndex).EndAnalysis = mdTrainDateEnd
                    ' Each new window ends the analysis period of the window before it at its own
                    ' boundary; the newest keeps the training end date.
                    If nNewNNIndex > 0 Then
                        matNN(nNewNNIndex - 1).EndAnalysis = dNextUpdate
                    End If
                    nNewNNIndex = nNewNNIndex + 1
                End If
                dCurrent = dNextUpdate
            End While
        End If
    End Sub

    ''' <summary>
    ''' Full training for static networks and for dynamic ones with no windows yet; otherwise full
    ''' training once a step boundary has passed since the latest window that holds a trained
    ''' network, and none when the current date is earlier than that window.
    ''' </summary>
    Private Function TrainType() As enuAITrain
        If moLongNN Is Nothing OrElse Not moLongNN.Dynamic Then
            Return enuAITrain.enuAITrainFull
        Else
            Dim dLastTrained As Date
            Dim dCurrentDate As Date
            Dim dCheckDate As Date
            Dim nNNSteps As Integer
            Dim bTrainNow As Boolean

            If matNN Is Nothing OrElse matNN.Length = 0 Then
                Return enuAITrain.enuAITrainFull
            End If
            ' The latest end date among trained windows, starting from the first window, which
            ' counts whether trained or not.
            dLastTrained = matNN(0).EndDataCollection
            For i As Integer = 1 To matNN.Length - 1
                If matNN(i).EndDataCollection > dLastTrained AndAlso (matNN(i).TrainedLong Or matNN(i).TrainedShort) Then
                    dLastTrained = matNN(i).EndDataCollection
                End If
            Next
            dCurrentDate = Today
            If dCurrentDate < dLastTrained Then
                'Historical time travel mode. Not permitted at this point.
                Return enuAITrain.enuAITrainNone
            End If
            ' Days are walked from the day after that date up to today, counting steps from 0.
            ' Weekly example: after a Wednesday the walk starts on Thursday with step 0, reaches
            ' the first Sunday at step 3 (too early) and the next Sunday at step 10, so full
            ' training starts once today reaches that second Sunday.
            dCheckDate = dLastTrained.AddDays(1)
            While dCheckDate.Date <= dCurrentDate.Date

                Select Case moLongNN.DynamicStep
                    Case CNeuralNetwork.enuDynamicStepType.enuDaily
                        bTrainNow = True
                    Case CNeuralNetwork.enuDynamicStepType.enuWeekly
                        bTrainNow = nNNSteps >= 7 AndAlso dCheckDate.DayOfWeek = System.DayOfWeek.Sunday
                    Case CNeuralNetwork.enuDynamicStepType.enuMonthly
                        bTrainNow = nNNSteps >= 28 AndAlso dCheckDate.Day = 1
                    Case CNeuralNetwork.enuDynamicStepType.enuQuarterly
                        bTrainNow = (nNNSteps >= 28 AndAlso dCheckDate.Day = 1) And (dCheckDate.Month = 1 Or dCheckDate.Month = 4 Or dCheckDate.Month = 7 Or dCheckDate.Month = 10)
                    Case CNeuralNetwork.enuDynamicStepType.enuBiyearly
                        bTrainNow = (nNNSteps >= 28 AndAlso dCheckDate.Day = 1) And (dCheckDate.Month = 1 Or dCheckDate.Month = 7)
                    Case CNeuralNetwork.enuDynamicStepType.enuYearly
                        bTrainNow = nNNSteps >= 365 AndAlso dCheckDate.DayOfYear = 1
                End Select

                If bTrainNow Then
                    Return enuAITrain.enuAITrainFull
                End If
                dCheckDate = dCheckDate.AddDays(1)
                nNNSteps += 1
            End While
            Return enuAITrain.enuAITrainNone
        End If
    End Function

    Private Sub InitializeNetworksFromDB(ByVal oIni As CIni)
        ' The templates get their settings from the INI before matNN is built, since
        ' LoadNetworksFromDB reads the Dynamic, Global and Cluster switches from moLongNN.
        LoadINISettings(moLongNN, oIni, True)
        LoadINISettings(moShortNN, oIni, False)
        LoadNetworksFromDB(oIni)
    End Sub

    ''' <summary>
    ''' Rebuilds matNN from the stored network tables: one CDynamicClusterNetwork per trained date,
    ''' symbol and individual, each with fresh long and short networks that load their weights from
    ''' the tables read once here. Nothing is rebuilt when no long or short network or data exists.
    ''' </summary>
    Public Sub LoadNetworksFromDB(ByVal oIni As CIni)
        Dim sNativeInfo As String = String.Empty
        Try
            Dim nTmpLongCounter As Integer
            Dim nTmpShortCounter As Integer
            Dim nTmpDynamicCounter As Integer
            Dim oConnIo As CADOConnection
            Dim oTmpDataTable As DataTable, oTmpDataTableWhh As DataTable
            Dim oTmpDataTableWho As DataTable
            Dim oTmpGridDataTable As DataTable
            Dim aoTmpStatsDataTable() As DataTable, aoTmpRegressionDataTable As DataTable, oTmpCertaintyDataTable As DataTable

            Dim oTmpShortDataTable As DataTable, oTmpShortDataTableWhh As DataTable
            Dim oTmpShortDataTableWho As DataTable
            Dim oTmpShortGridDataTable As DataTable
            Dim aoTmpShortStatsDataTable() As DataTable, aoTmpShortRegressionDataTable As DataTable, oTmpShortCertaintyDataTable As DataTable

            Dim adtDates() As Date, asSymbols() As String, anIndividuals() As Integer
            Dim dtTmpDate As Date, sTmpSymbol As String
            Dim nCurrentIndex As Integer
            Dim bLongNetworkExists As Boolean, bShortNetworkExists As Boolean, bLongDataNetworkExists As Boolean, bShortDataNetworkExists As Boolean
            Dim bCluster, bDynamic As Boolean
            Dim bDynamicExists As Boolean, bSymbolExists As Boolean, bClusterExists As Boolean

            ' Each dimension counts 1 when its feature is off or nothing is stored, so a global,
            ' static, single network yields a single matNN entry.
            Dim nLongDynamics As Integer = 1
            Dim nLongSymbols As Integer = 1
            Dim nLongIndividuals As Integer = 1

            oConnIo = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;" & _
                "Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;" & _
                "Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;" & _
                "Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;" & _
                "Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;" & _
                "Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;" & _
                "Persist Security Info=False;Data Source=" & Me.msStrategyPath)
            oConnIo.Open()

            moLongNN.CheckNetworkExistance(oConnIo, Me.msUniqueID, bLongNetworkExists, bShortNetworkExists, bLongDataNetworkExists, bShortDataNetworkExists, bCluster, bDynamic)

            'We load the datatables and the rows only if neural networks exist at least for LONG or SHORT
            If Not (bLongNetworkExists Or bShortNetworkExists Or bLongDataNetworkExists Or bShortDataNetworkExists) Then Exit Sub

            'we need this before loading the datatables, so that we pass the appropriate parameters to the Load and filtering method
            If moLongNN.Dynamic Then
                bDynamicExists = moLongNN.GetTrainedNets(oConnIo, Me.msUniqueID, CNeuralNetwork.enuNetworkType.enuDate, Nothing,
                                    adtDates, Nothing)
                If bDynamicExists Then nLongDynamics = adtDates.Length
            End If
            If Not moLongNN.Global Then
                bSymbolExists = moLongNN.GetTrainedNets(oConnIo, Me.msUniqueID, CNeuralNetwork.enuNetworkType.enuSymbol, asSymbols, Nothing, Nothing)
                If bSymbolExists Then nLongSymbols = asSymbols.Length
            End If
            If moLongNN.Cluster Then
                bClusterExists = moLongNN.GetTrainedNets(oConnIo, Me.msUniqueID, CNeuralNetwork.enuNetworkType.enuIndividual, Nothing, Nothing, anIndividuals)
                If bClusterExists Then nLongIndividuals = anIndividuals.Length
            End If

            ' A table load that fails for either direction ends the rebuild and leaves matNN as it
            ' was.
            If (bLongNetworkExists Or bLongDataNetworkExists) AndAlso Not moLongNN.LoadDataTables(oConnIo, True, Me.msUniqueID,
                            oTmpDataTable, oTmpDataTableWhh, oTmpDataTableWho, oTmpGridDataTable, oTmpCertaintyDataTable,
                            aoTmpStatsDataTable, aoTmpRegressionDataTable) Then Exit Sub
            If (bShortNetworkExists Or bShortDataNetworkExists) AndAlso Not moShortNN.LoadDataTables(oConnIo, False, Me.msUniqueID,
                            oTmpShortDataTable, oTmpShortDataTableWhh, oTmpShortDataTableWho, oTmpShortGridDataTable, oTmpShortCertaintyDataTable,
                            aoTmpShortStatsDataTable, aoTmpShortRegressionDataTable) Then Exit Sub

            ' Example: 2 trained dates, 3 symbols and 4 individuals give 24 entries; the loops
            ' fill them in date, then symbol, then individual order, so date 1, symbol 2,
            ' individual 3 sits at (1 * 3 + 2) * 4 + 3 = 23.
            ReDim matNN(nLongDynamics * nLongSymbols * nLongIndividuals - 1)

            For nTmpDynamicCounter = 0 To nLongDynamics - 1
                If bDynamicExists Then dtTmpDate = adtDates(nTmpDynamicCounter)

                For nTmpLongCounter = 0 To nLongSymbols - 1
                    If bSymbolExists Then sTmpSymbol = asSymbols(nTmpLongCounter)
                    For nTmpShortCounter = 0 To nLongIndividuals - 1
                        matNN(nCurrentIndex) = New CDynamicClusterNetwork()
                        If bLongNetworkExists Or bLongDataNetworkExists Then
                            matNN(nCurrentIndex).LongNeuralNetwork = New CNeuralNetwork
                            LoadINISettings(matNN(nCurrentIndex).LongNeuralNetwork, oIni, True)

                            ' LoadNetwork picks the rows for this symbol, date and individual from
                            ' the shared tables and returns whether a trained network was found;
                            ' that result becomes TrainedLong.
                            matNN(nCurrentIndex).TrainedLong = matNN(nCurrentIndex).LongNeuralNetwork.LoadNetwork(oTmpDataTable, oTmpDataTableWhh, oTmpDataTableWho, oTmpGridDataTable, aoTmpStatsDataTable, aoTmpRegressionDataTable, sTmpSymbol, dtTmpDate, nTmpShortCounter)
                        End If

                        'A trained network of one type does not imply a trained
                        'network of any other type, so each direction is checked on its own.
                        If bShortNetworkExists Or bShortDataNetworkExists Then
                            matNN(nCurrentIndex).ShortNeuralNetwork = New CNeuralNetwork
                            LoadINISettings(matNN(nCurrentIndex).ShortNeuralNetwork, oIni, False)

                            matNN(nCurrentIndex).TrainedShort = matNN(nCurrentIndex).ShortNeuralNetwork.LoadNetwork(oTmpShortDataTable, oTmpShortDataTableWhh,
                                oTmpShortDataTableWho, oTmpShortGridDataTable, aoTmpShortStatsDataTable, aoTmpShortRegressionDataTable, sTmpSymbol, dtTmpDate, nTmpShortCounter)
                        End If
                        ' The key fields are stored even when a direction has no network, so
                        ' LoadLocalNetwork can match the entry and then return Nothing for that
                        ' direction.
                        matNN(nCurrentIndex).Individual = nTmpShortCounter
                        matNN(nCurrentIndex).Symbol = sTmpSymbol
                        matNN(nCurrentIndex).EndDataCollection = dtTmpDate
                        nCurrentIndex = nCurrentIndex + 1
                    Next nTmpShortCounter
                Next nTmpLongCounter
            Next nTmpDynamicCounter

            oConnIo.Close()
            oConnIo.Dispose()
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub
#End Region

#Region " Data Collection "

    Private Sub InitializeDataCollection()
        Dim oIni As CIni

        ' The main timeframe at this moment becomes the training timeframe; PerformDataCollection
        ' ignores data in any other timeframe, and both values are stored in the INI.
        mnTrainPeriodicity = goGlobals.MainPeriodicity
        mnTrainCompression = goGlobals.MainCompression
        oIni = New CIni(Me.msStrategyPath, Me.msUniqueID)

        InitStops(oIni, Me.msStrategyPath, Me.moTradePlans, Me.moStops, Me.moStopNBar, Me.moStopNPP, Me.mbTradePlan, True)

        oIni.SaveData("Train", "Periodicity", CInt(mnTrainPeriodicity))
        oIni.SaveData("Train", "Compression", CInt(mnTrainCompression))
        oIni.Dispose()

        ' Delete previous networks
        If Not mbCollect Then CNeuralNetwork.DeleteResults(msStrategyPath, msUniqueID, moLongNN.Dynamic)

        ' Counts are refreshed so SaveDataToTable numbers new rows after any samples already
        ' stored.
        Me.CountSamples(True, mnLongSamples)
        Me.CountSamples(False, mnShortSamples)

        ' With no samples in either table the date range is reset to empty, so the range is set
        ' only by the data collected now.
        If (Me.mnLongSamples = 0 And Me.mnShortSamples = 0) Then
            mdTrainDateStart = Today()
            mdTrainDateEnd = #1/1/1970#
        End If

    End Sub

    Private Sub PerformDataCollection(ByVal oDP As CNSDPBase, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal tSettings As TypeAnalyzeSettings, ByVal oSymbol As INSSymbol, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase)
        Dim nStartRec As Integer, nNumRec As Integer

        ' Only data in the training timeframe is collected; other timeframes pass through
        ' unchanged.
        If oDP.Periodicity = mnTrainPeriodicity AndAlso oDP.Compression = mnTrainCompression Then
            ' >>> Save Data
            ' >>> Collect Long Data into msUniqueID_Data-L
            If Me.CountSamples(True, mnLongSamples) = True Then
                CreateDataTable(CountInputs(mcolInputs, True), True)
            End If

            ' >>> Collect Short Data into msUniqueID_Data-S
            If Me.CountSamples(False, mnShortSamples) = True Then
                CreateDataTable(CountInputs(mcolInputs, False), False)
            End If

            CollectData(oDP, oSymbol, lStartRec, lNumRec, tSettings, oSignals, oResult)

            ' GetTrainingPeriod turns the template's last date, bar count, back-test flag and
            ' warm-up into the start record and count of the training window.
            modAIUtils.GetTrainingPeriod(Me.moLongNN.LastDate, Me.moLongNN.BarsPriorTo, Me.moLongNN.BackTest, oDP, lStartRec, lNumRec, tSettings, Me.moLongNN.WarmUp, nStartRec, nNumRec)

            ' Dynamic networks widen the range to the data's first and last bar; static networks
            ' widen it to the training window only.
            If moLongNN.Dynamic Then
                ' In case of dynamic training, update these values with the actual trained limits
                If oDP.Date(0) < Me.mdTrainDateStart Then Me.mdTrainDateStart = oDP.Date(0)
                If lNumRec > 0 Then
                    If oDP.Date(lNumRec - 1) > Me.mdTrainDateEnd Then Me.mdTrainDateEnd = oDP.Date(lNumRec - 1)
                End If
            Else
                If nStartRec < oDP.NumRec Then
                    If oDP.Date(nStartRec) < Me.mdTrainDateStart Then Me.mdTrainDateStart = oDP.Date(nStartRec)
                End If
                If nNumRec > 0 AndAlso oDP.Date(nStartRec + nNumRec) > Me.mdTrainDateEnd Then Me.mdTrainDateEnd = oDP.Date(nStartRec + nNumRec)
            End If
            ' Window boundaries are recomputed from the widened range, and matNN may be replaced.
            Me.InitializeDynamicBoundaries(oDP)
        End If

    End Sub

    Private Sub TrainPerSymbol(ByVal oSymbol As INSSymbol)
        Dim oIni As CIni
        Dim sSymbol As String

        ' Runs unless the block only collects without retraining.
        If Not mbCollect OrElse mbRetrain Then
            If goSecurity.AuthorizedARM2(oSymbol.SymbolType) Then
                ' Per-symbol training only applies to non-global networks; fund symbols use their
                ' "Commodity" string, the same key LoadLocalNetwork matches against.
                If Not moLongNN.Global Then
                    sSymbol = oSymbol.Symbol
                    If oSymbol.SymbolType = enuSymbolType.enuSymbolTypeFund Then
                        sSymbol = oSymbol.GetString("Commodity")
                    End If

                    Dim oConn As CADOConnection
                    oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;" & _
                        "Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;" & _
                        "Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;" & _
                        "Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;" & _
                        "Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;" & _
                        "Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;" & _
                        "Persist Security Info=False;Data Source=" & Me.msStrategyPath)

                    oConn.Open()
                    Dim bIsMember As Boolean = moLongNN.IsTrainedSymbol(oConn, Me.msUniqueID, sSymbol)
                    oConn.Close()
                    oConn.Dispose()
                    ' A symbol is trained once; a symbol already present in the stored networks is
                    ' skipped.
                    If Not bIsMember Then 'This symbol hasn't been trained, so let's train it
                        oIni = New CIni(Me.msStrategyPath, Me.msUniqueID)
                        InitNetworks(msStrategyPath, oIni)

                        Dim oTrainingDlg As New frmNNRun
                        oTrainingDlg.Show()
                        ' The dialog trains the template networks for this symbol and works on
                        ' matNN; the input types of each direction come from GetInputTypes.
                        Call oTrainingDlg.Run(Me.msUniqueID, sSymbol,
                                Me.matNN, Me.moLongNN, Me.moShortNN, GetInputTypes(mcolInputs, True), GetInputTypes(mcolInputs, False), Not Me.mbLogScore)

                        oTrainingDlg.Dispose()

                        oIni.SaveData("Samples", "StartDate", Me.mdTrainDateStart)
                        oIni.SaveData("Samples", "EndDate", Me.mdTrainDateEnd)
                        ' The stored sample counts are set to zero after a per-symbol run.
                        oIni.SaveData("Samples", "NumLong", 0)
                        oIni.SaveData("Samples", "NumShort", 0)

                        oIni.Dispose()
                        oIni = Nothing
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub Train()
        Dim oIni As CIni

        If Not mbCollect OrElse mbRetrain Then
            If goSecurity.AuthorizedARM2Funds() Or goSecurity.AuthorizedARM2Stocks() Or goSecurity.AuthorizedARM2Futures() Then
                ' A global network is trained once here over all collected samples; non-global
                ' networks were trained per symbol in the earlier pass, so only the final tasks
                ' run for them.
                If moLongNN.Global Then 'This means that it hasn't been trained at all, so let's train it
                    oIni = New CIni(Me.msStrategyPath, Me.msUniqueID)
                    InitNetworks(msStrategyPath, oIni)
                    Dim oTrainingDlg As New frmNNRun
                    oTrainingDlg.Show()
                    Call oTrainingDlg.Run(Me.msUniqueID, Nothing,
                            Me.matNN, Me.moLongNN, Me.moShortNN, GetInputTypes(mcolInputs, True), GetInputTypes(mcolInputs, False), Not goSecurity.AuthorizedDalrizaInternal)
                    oTrainingDlg.Dispose()

                    oIni.Dispose()
                    oIni = Nothing
                End If

                ' The final tasks run after training of either kind, as long as the authorization
                ' test above passed.
                PerformFinalTasks()
            End If
        End If

    End Sub

    Private Sub PerformFinalTasks()
        Dim bLongNetworkExists As Boolean, bShortNetworkExists As Boolean, bLongDataNetworkExists As Boolean, bShortDataNetworkExists As Boolean
        Dim bCluster, bDynamic As Boolean
        Dim oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;" & _
                "Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;" & _
                "Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;" & _
                "Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;" & _
                "Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;" & _
                "Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;" & _
                "Persist Security Info=False;Data Source=" & Me.msStrategyPath)
        oConn.Open()
        Me.moLongNN.CheckNetworkExistance(oConn, Me.msUniqueID, bLongNetworkExists, bShortNetworkExists, bLongDataNetworkExists, bShortDataNetworkExists, bCluster, bDynamic)
        oConn.Close()
        oConn.Dispose()

        Dim oIni As CIni
        oIni = New CIni(Me.msStrategyPath, Me.msUniqueID)

        ' When any network or its data exists the block stops asking for retraining, stores the
        ' date range and sample counts, and rebuilds matNN from the new tables.
        If bLongNetworkExists Or bShortNetworkExists Or bLongDataNetworkExists Or bShortDataNetworkExists Then
            InitNetworks(Me.msStrategyPath, oIni)
            mbRetrain = False
            oIni.SaveData("Train", "Value", mbRetrain)

            oIni.SaveData("Samples", "StartDate", Me.mdTrainDateStart)
            oIni.SaveData("Samples", "EndDate", Me.mdTrainDateEnd)
            oIni.SaveData("Samples", "NumLong", Me.mnLongSamples)
            oIni.SaveData("Samples", "NumShort", Me.mnShortSamples)

            InitializeNetworksFromDB(oIni)

        End If

        oIni.Dispose()
        oIni = Nothing
        ' Empty sample tables are dropped and the database is compacted once training has
        ' finished.
        Call RemoveEmptyTables()

        DBCompact(msStrategyPath)

    End Sub

    '/////////////////////////////////////////////////////////////////////////////////////////////////////
    Private Sub CalculateTarget(ByVal bLong As Boolean, ByVal oDP As COTDPBase, ByVal oSymbol As INSSymbol, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afTarget() As Single, ByRef anBarsInTrade() As Integer, ByVal tSettings As TypeAnalyzeSettings, ByVal oResult As CVotingResultBase, ByVal anLongScore() As Short, ByVal anShortScore() As Short)

        Dim anEntryPrice(oDP.NumRec - 1) As Integer
        ' Both arrays are sized to the last record, so they are indexed by absolute record number;
        ' entries before nStartRec stay zero.
        ReDim anBarsInTrade(nStartRec + nNumRec - 1)
        ReDim afTarget(nStartRec + nNumRec - 1)

        For nRec As Integer = nStartRec To nStartRec + nNumRec - 1
            ' >>> Calculate Target According to Target type

            CalculateTargetPerRecord(bLong, oDP, oSymbol, nRec, anBarsInTrade, afTarget, tSettings, oResult, anLongScore, anShortScore)
        Next nRec
    End Sub

    '/////////////////////////////////////////////////////////////////////////////////////////////////////
    Private Sub CalculateTargetPerRecord(ByVal bLong As Boolean, ByVal oDP As COTDPBase, ByVal oSymbol As INSSymbol,
            ByVal nRec As Integer, ByRef anBarsInTrade() As Integer, ByRef afTarget() As Single, ByVal tSettings As TypeAnalyzeSettings,
            ByVal oResult As CVotingResultBase, ByVal anLongScore() As Short, ByVal anShortScore() As Short)

        Dim nBarsInTrade As Integer
        Dim oOrder As COrderStrategy
        Dim sStrategy As String

        sStrategy = System.IO.Path.GetFileNameWithoutExtension(msStrategyPath)

        ' GetTargetOrders reports whether a trade can be built from this record and returns its
        ' length in bars and the order; without a trade the target is NaN, which FormatData later
        ' skips.
        If GetTargetOrders(bLong, nRec, oDP, oSymbol, mbTradePlan, Me.moTradePlans, Me.moStops, tSettings, oResult,
                anLongScore, anShortScore, Me.msUniqueID, sStrategy, nBarsInTrade, oOrder) Then
            anBarsInTrade(nRec) = nBarsInTrade
            Dim fTargetProfitPct As Single = oOrder.fProfitPctGross
            Dim fTargetAPR As Single = oOrder.fAPR

            Select Case Me.mnTargetType
                Case CNeuralNetwork.enuTargetType.enuProfit
                    afTarget(nRec) = fTargetProfitPct
                Case CNeuralNetwork.enuTargetType.enuAPR
                    afTarget(nRec) = fTargetAPR
                Case CNeuralNetwork.enuTargetType.enuDirection
                    ' Direction is 1 for a profitable trade and 0 otherwise, so a profit of 0
                    ' gives 0.
                    afTarget(nRec) = CType(IIf(fTargetProfitPct > 0, 1, 0), Single)
                Case CNeuralNetwork.enuTargetType.enuSignalToNoise
                    afTarget(nRec) = SignalToNoiseRatio(bLong, nRec, nBarsInTrade, oDP)
                Case CNeuralNetwork.enuTargetType.enuExcursion
                    afTarget(nRec) = Excursion(bLong, nRec, nBarsInTrade, fTargetProfitPct, oDP)
                Case CNeuralNetwork.enuTargetType.enuWildersRisk
                    afTarget(nRec) = WildersRisk(bLong, nRec, nBarsInTrade, oDP)
                Case CNeuralNetwork.enuTargetType.enuRange
                    afTarget(nRec) = Range(nRec, nBarsInTrade, oDP, Me.mfTargetParameter)
                Case CNeuralNetwork.enuTargetType.enuNetRange
                    afTarget(nRec) = NetRange(nRec, nBarsInTrade, oDP, Me.mfTargetParameter)
                Case CNeuralNetwork.enuTargetType.enuRangeSignChanges
                    afTarget(nRec) = RangeSignChanges(nRec, nBarsInTrade, oDP)
                Case CNeuralNetwork.enuTargetType.enuDirectionChanges
                    afTarget(nRec) = DirectionChanges(nRec, nBarsInTrade, oDP)
                Case CNeuralNetwork.enuTargetType.enuHurstExponent
                    afTarget(nRec) = HurstExponent(nRec, nBarsInTrade, oDP, Me.mfTargetParameter)
                Case CNeuralNetwork.enuTargetType.enuOmniLanguageFormula
                    afTarget(nRec) = modAIUtils.VBATarget(bLong, nRec, nBarsInTrade, oDP, Me.msVBARootName)
                Case CNeuralNetwork.enuTargetType.enuTickProfit
                    ' Profit in ticks, negated for shorts: a long entry at 100 and exit at 100.5
                    ' with tick size 0.25 gives 2, a short with the same prices gives -2. A zero
                    ' tick size falls back to mfTargetParameter. The positive variant below clamps
                    ' losses to 0.
                    afTarget(nRec) = CSng((oOrder.fExitValue - oOrder.fEntryValue) / CDbl(IIf(oDP.TickSize <> 0, oDP.TickSize, Me.mfTargetParameter)) * CInt(IIf(bLong, 1, -1)))
                Case CNeuralNetwork.enuTargetType.enuPositiveTickProfit
                    afTarget(nRec) = CSng(Math.Max(0, (oOrder.fExitValue - oOrder.fEntryValue) / CDbl(IIf(oDP.TickSize <> 0, oDP.TickSize, Me.mfTargetParameter)) * CInt(IIf(bLong, 1, -1))))
            End Select
        Else
            afTarget(nRec) = Single.NaN
        End If
    End Sub

    '/////////////////////////////////////////////////////////////////////////////////////////////////////
    Private Sub AssignScore(ByVal bLong As Boolean, ByVal oDP As INSDP, ByVal nStartRec As Integer, ByVal nNumRec As Integer,
            ByVal anVotedSig As System.Array, ByVal anVotedRec As System.Array, ByRef anScore() As Short, ByRef afPrediction() As Single,
            ByVal afData(,) As Single, ByVal oSymbol As INSSymbol, ByRef oSignals As INSVotingSignals, ByVal tSettings As TypeAnalyzeSettings)

        ' Runs the matching network for each record, turns its output into a score, combines
        ' cluster individuals, and fills anScore and afPrediction, both indexed by absolute
        ' record.
        Dim afInputs() As Single
        Dim fScore As Single
        Dim oTargetNN As CNeuralNetwork
        Dim nNumNetworks As Integer = 1
        Dim dEndDataCollection As DateTime
        Dim fClusterScore As Single, fRecScore As Single

        ' A cluster runs one network per individual per record; other layouts run one.
        If Me.moLongNN.Cluster Then nNumNetworks = Me.moLongNN.NumIndividuals

        'Number of Inputs is not the same as the number of child signals
        'Because in case of AND-ed, there may be more child signals than inputs
        ReDim afInputs(CountInputs(Me.mcolInputs, bLong))

        Dim anSignalType() As Integer = GetSignalTypes(Me.mcolInputs)

        Dim afActualValue() As Single
        Dim afActualScore() As Single
        Dim nNumChildSignals As Integer = 0
        If Not oSignals Is Nothing Then nNumChildSignals = oSignals.NumChildSignals

        ReDim afPrediction(nStartRec + nNumRec - 1)
        ReDim anScore(nStartRec + nNumRec - 1)

        ' Actual values are computed once for the whole range, up to the last record, before
        ' scoring when logging is on and no cluster is used.
        If Me.mbLogScore And Not moLongNN.Cluster Then
            CalculateActualScore(oDP, nStartRec + nNumRec - 1, oSymbol, tSettings, Nothing, bLong, anScore, afActualValue, afActualScore)
        End If

        Dim fClusterPrediction As Single
        Dim nNoOfLocalNNs As Integer

        For i As Integer = nStartRec To nStartRec + nNumRec - 1
            fClusterScore = 0
            fClusterPrediction = 0
            fRecScore = 0
            nNoOfLocalNNs = 0
            For indvd As Integer = 0 To nNumNetworks - 1
                'Get the right network
                oTargetNN = Me.LoadLocalNetwork(bLong, oSymbol, oDP, oDP.Date(i), indvd, dEndDataCollection)

                If Not oTargetNN Is Nothing Then
                    'Rather than trying to mimic the cluster set the primary synaptic weights, we use this
                    'relatively high level approach.
                    anScore(i) = 0
                    If Me.PerformRescale(oTargetNN, afData, bLong, i, afInputs) Then
                        ' The network output is scaled by 100, so an output of 0.73 becomes a
                        ' score of 73.
                        fScore = CType(oTargetNN.RunNetwork(afInputs) * 100, Single) 'Get the prediction
                        ' A NaN output counts as score 0 and is not included in nNoOfLocalNNs, so
                        ' in average mode it adds 0 to the sum without being counted in the
                        ' divisor.
                        If Single.IsNaN(fScore) Then
                            fScore = 0
                        Else
                            ' The prediction is the network output mapped back to the target scale
                            ' with InvRescale, for the output position given by oNN.Inputs.
                            afPrediction(i) = oTargetNN.InvRescale(CType(fScore / 100, Double), oTargetNN.Inputs)
                            ' Targets that measure profit, APR, direction and the like are clamped
                            ' to 0..100 unless cutoff mode is on: an output of 1.23 becomes 123
                            ' and then 100, one of -0.2 becomes 0.
                            If Me.mnTargetType <> CNeuralNetwork.enuTargetType.enuRange _
                                And Me.mnTargetType <> CNeuralNetwork.enuTargetType.enuNetRange _
                                And Me.mnTargetType <> CNeuralNetwork.enuTargetType.enuRangeSignChanges _
                                And Me.mnTargetType <> CNeuralNetwork.enuTargetType.enuDirectionChanges _
                                And Me.mnTargetType <> CNeuralNetwork.enuTargetType.enuHurstExponent _
                                And Me.mnTargetType <> CNeuralNetwork.enuTargetType.enuOmniLanguageFormula _
                                And Me.mnTargetType <> CNeuralNetwork.enuTargetType.enuTickProfit _
                                And Me.mnTargetType <> CNeuralNetwork.enuTargetType.enuPositiveTickProfit _
                                And Not Me.mbTargetCutoff Then
                                ' >>> Saturate these target types
                                ' >>> All other scores must be within 0 and 100
                                If fScore > 100 Then
                                    fScore = 100
                                End If
                                If fScore < 0 Then
                                    fScore = 0
                                End If
                            End If
                            nNoOfLocalNNs += 1
                        End If

                        fRecScore = CType(fScore, Single)
                        ' With this additional authorization, range-like targets use the raw
                        ' prediction instead of the scaled output (Hurst times 100), and cutoff
                        ' mode rescales it for comparison with the cutoffs.
                        If goSecurity.AuthorizedDalrizaInternal Then
                            If Me.mnTargetType = CNeuralNetwork.enuTargetType.enuRange _
                                Or Me.mnTargetType = CNeuralNetwork.enuTargetType.enuNetRange _
                                Or Me.mnTargetType = CNeuralNetwork.enuTargetType.enuRangeSignChanges _
                                Or Me.mnTargetType = CNeuralNetwork.enuTargetType.enuDirectionChanges _
                                Or Me.mnTargetType = CNeuralNetwork.enuTargetType.enuHurstExponent _
                                Or Me.mnTargetType = CNeuralNetwork.enuTargetType.enuOmniLanguageFormula _
                                Or Me.mnTargetType = CNeuralNetwork.enuTargetType.enuTickProfit _
                                Or Me.mnTargetType = CNeuralNetwork.enuTargetType.enuPositiveTickProfit Then
                                If Me.mnTargetType = CNeuralNetwork.enuTargetType.enuHurstExponent Then
                                    fRecScore = afPrediction(i) * 100
                                Else
                                    fRecScore = afPrediction(i)
                                End If
                            End If

                            ' In cutoff mode, range and tick targets are divided by the tick
                            ' multiplier only; other targets by tick size times multiplier, with
                            ' 0.01 when the tick size is 0. A prediction of 0.5 with tick size
                            ' 0.25 and multiplier 1 gives 2.
                            If Me.mbTargetCutoff And Me.mnTargetType <> CNeuralNetwork.enuTargetType.enuHurstExponent Then
                                If Me.mnTargetType = CNeuralNetwork.enuTargetType.enuRange _
                                Or Me.mnTargetType = CNeuralNetwork.enuTargetType.enuNetRange _
                                Or Me.mnTargetType = CNeuralNetwork.enuTargetType.enuTickProfit _
                                Or Me.mnTargetType = CNeuralNetwork.enuTargetType.enuPositiveTickProfit Then
                                    'Value Range: Values greater than 1! (In the range far beyond)
                                    fRecScore = afPrediction(i) / Me.mfTickMultiplier
                                Else 'Value Range: Values between -1 to 1 (sometimes beyond)
                                    fRecScore = afPrediction(i) / (CSng(IIf(oDP.TickSize <> 0, oDP.TickSize, 0.01)) * Me.mfTickMultiplier)
                                End If
                            End If
                        End If

                        ' Average mode sums scores and predictions; minimum and maximum modes take
                        ' individual 0's values as the start and compare every later individual
                        ' against them.
                        If moLongNN.Cluster Then
                            ' >>> Pick smallest or largest Score of cluster
                            Select Case Me.mnClusterMethod
                                Case enuClusterMethod.enuAverage
                                    fClusterScore += fRecScore
                                    fClusterPrediction += afPrediction(i)
                                Case enuClusterMethod.enuMinimum
                                    fClusterScore = CSng(IIf(indvd = 0, fRecScore, Math.Min(fClusterScore, fRecScore)))
                                    fClusterPrediction = CSng(IIf(indvd = 0, afPrediction(i), Math.Min(fClusterPrediction, afPrediction(i))))
                                Case enuClusterMethod.enuMaximum
                                    fClusterScore = CSng(IIf(indvd = 0, fRecScore, Math.Max(fClusterScore, fRecScore)))
                                    fClusterPrediction = CSng(IIf(indvd = 0, afPrediction(i), Math.Max(fClusterPrediction, afPrediction(i))))
                            End Select
                        End If
                    End If
                End If
            Next indvd
            If moLongNN.Cluster Then
                'Assign the score >>> Input filter
                If Me.mnClusterMethod = enuClusterMethod.enuAverage Then
                    ' Average of the counted individuals, clamped to 0..100: scores 40, 60 and 80
                    ' from three individuals give 180 / 3 = 60. With none counted the sum is used
                    ' unchanged.
                    anScore(i) = CType(Math.Min(Math.Max(0, CType(IIf(nNoOfLocalNNs > 0, fClusterScore / nNoOfLocalNNs, fClusterScore), Short)), 100), Short)
                    afPrediction(i) = CSng(IIf(nNoOfLocalNNs > 0, fClusterPrediction / nNoOfLocalNNs, fClusterPrediction))
                Else
                    ' Minimum and maximum are converted with CShort, which rounds to the nearest
                    ' even integer on a half (72.5 gives 72) and throws OverflowException outside
                    ' the Short range.
                    anScore(i) = CShort(fClusterScore)
                    afPrediction(i) = fClusterPrediction
                End If
            Else
                ' Without a cluster the last score is converted the same way and is not clamped
                ' here, so range-like targets can give scores outside 0..100.
                anScore(i) = CType(fRecScore, Short)
            End If
            If Me.mbLogScore Then
                ' Each logged line records the score, the prediction, the actual score and value,
                ' and whether the record was voted for this direction.
                LogScore(bLong, oDP, i, fScore, afPrediction(i), afActualScore(i), afActualValue(i), IsVotedRec(i, anVotedSig, anVotedRec, bLong))
            End If
        Next i
    End Sub

    '/////////////////////////////////////////////////////////////////////////////////////////////////////
    Private Function PerformRescale(ByVal oNeuralNet As CNeuralNetwork, ByVal afData(,) As Single, ByVal bLong As Boolean,
            ByVal nRec As Integer, ByRef afInputs() As Single) As Boolean

        Dim nNumInputs As Integer
        Dim i As Integer
        Dim anSignalType() As Integer = GetSignalTypes(Me.mcolInputs)

        'Only if the sample are within the acceptable range based on the outlier factor, we proceed to score them
        'so, we initialize samplesinrange to true
        'We need to check the samples of all inputs (different variables on different scales), because
        'even one outlier disqualifies the entire sample.
        PerformRescale = True

        'The loop below both collects the inputs and checks to see if they're all within range
        nNumInputs = 0
        For i = 1 To mcolInputs.Count
            ' An input applies when its signal type is 0, or 1 for the long network, or 2 for the
            ' short one. With types (0, 1, 2) the long network gets inputs 1 and 2 and the short
            ' network inputs 1 and 3.
            If anSignalType(i) = 0 Or CBool(IIf(bLong, anSignalType(i) = 1, anSignalType(i) = 2)) Then
                If Me.mnIgnoreSamples > 0 Then
                    PerformRescale = PerformRescale And oNeuralNet.IsWithinRange(CDbl(afData(i, nRec)), nNumInputs, Me.mnIgnoreSamples)
                End If
                Dim fInputValue As Single
                fInputValue = afData(i, nRec)
                ' nNumInputs is the network's own input position, so Rescale uses the scaling
                ' stored for that position even when inputs in between were skipped.
                afInputs(nNumInputs) = oNeuralNet.Rescale(CDbl(fInputValue), nNumInputs)
                nNumInputs = nNumInputs + 1
            End If
        Next i
    End Function

    '/////////////////////////////////////////////////////////////////////////////////////////////////////
    Private Sub LogScore(ByVal bLong As Boolean, ByVal oDP As INSDP, ByVal nRec As Integer, ByVal fNNScore As Single, ByVal fNNTarget As Single, ByVal fActualScore As Single, ByVal fActualTarget As Single, ByVal bIsVotedRec As Boolean)
        Dim sLogFileName As String
        Dim swFileWriter As IO.StreamWriter
        Dim sLine As String
        Dim bFileFound As Boolean
        Dim sHeader As String

        ' The log sits next to the strategy file: "Strat.ots" in folder D with ID "B7" logs long
        ' scores to D\Strat_B7-L.txt and short scores to D\Strat_B7-S.txt.
        sLogFileName = (IO.Path.GetDirectoryName(Me.msStrategyPath) & "\" & IO.Path.GetFileNameWithoutExtension(Me.msStrategyPath) & "_" & Me.msUniqueID & CStr(IIf(bLong, "-L.txt", "-S.txt")))

        sHeader = "Symbol, Date, NN Score, NN Target, Actual Score, Actual Target, Voted Rec"

        bFileFound = modAppUtils.FileExists(sLogFileName)

        ' The file is opened for append and shared for reading and writing, so several lines can
        ' be added across calls.
        swFileWriter = New IO.StreamWriter(New IO.FileStream(sLogFileName, IO.FileMode.Append, IO.FileAccess.Write, IO.FileShare.ReadWrite))

        ' CSng of a Boolean gives -1 for True and 0 for False, so voted records are logged as -1.
        sLine = oDP.Symbol & ", " & CStr(oDP.ArrDate(nRec)) & ", " & CStr(fNNScore) & ", " & CStr(fNNTarget) & ", " & CStr(fActualScore) & ", " & CStr(fActualTarget) & ", " & CStr(CSng(bIsVotedRec))

        swFileWriter.AutoFlush = True
        ' The header is written only when the file did not exist before this call.
        If Not bFileFound Then
            swFileWriter.WriteLine(sHeader)
        End If
        swFileWriter.WriteLine(sLine)
    End Sub

    '/////////////////////////////////////////////////////////////////////////////////////////////////////
    Private Function LoadLocalNetwork(ByVal bLong As Boolean, ByVal oSymbol As INSSymbol, ByVal oDP As CNSDPBase, ByVal dDate As Date, ByVal nIndividual As Integer, ByRef dEndDate As Date) As CNeuralNetwork
        Dim nNumNetworks As Integer
        Dim sSymbol As String

        If matNN Is Nothing Then Return Nothing
        nNumNetworks = matNN.Length - 1
        ' The search runs from the last entry back, and entries are ordered by date, so for
        ' dynamic networks the first match is the latest window whose end is on or before dDate.
        ' With windows ending on days 10, 20 and 30, a date on day 25 gets the day-20 window.
        For i As Integer = nNumNetworks To 0 Step -1
            Dim bAddToPass As Boolean
            bAddToPass = True
            ' Clustered entries must match the requested individual; non-global entries must match
            ' the symbol, with funds matched by their "Commodity" string and the data source's
            ' symbol used when no symbol object is given.
            If Me.moLongNN.Cluster Then
                bAddToPass = (matNN(i).Individual = nIndividual)
            End If

            If bAddToPass And Not Me.moLongNN.Global Then
                If Not oSymbol Is Nothing Then
                    sSymbol = oSymbol.Symbol
                    If oSymbol.SymbolType = enuSymbolType.enuSymbolTypeFund Then
                        sSymbol = oSymbol.GetString("Commodity")
                    End If
                Else
                    sSymbol = oDP.Symbol
                End If
                bAddToPass = bAddToPass And (sSymbol = matNN(i).Symbol)
            End If

            If bAddToPass And Me.moLongNN.Dynamic Then
                bAddToPass = bAddToPass And dDate >= matNN(i).EndDataCollection
            End If

            If bAddToPass Then
                dEndDate = matNN(i).EndDataCollection
                'So, i holds the right target network
                If bLong Then
                    Return matNN(i).LongNeuralNetwork
                Else
                    Return matNN(i).ShortNeuralNetwork
                End If
            End If
        Next i

        Return Nothing

    End Function
#End Region

#Region " Data Collection Helper Functions "
    '/////////////////////////////////////////////////////////////////////////////////////////////////////
    Private Function FormatData(ByVal bLong As Boolean, ByVal oDP As INSDP, ByVal oSymbol As INSSymbol, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal anVotedSig As System.Array, ByVal anVotedRec As System.Array, ByVal afData(,) As Single, ByVal afTarget() As Single, ByVal anBarsInTrade() As Integer, ByRef afFormatData(,) As Single, ByRef asInfo(,) As String) As Boolean
        ' Copies, for each usable record, the target and the inputs that apply to this direction
        ' into consecutive columns of afFormatData, plus symbol, entry date and exit date into
        ' asInfo; returns False when no record is usable.
        Dim nNumInputs As Integer
        Dim nInput As Integer
        Dim nNumInputsTotal As Integer
        Dim nRecUse As Integer
        Dim sSymbol As String
        Dim bNaN As Boolean
        Dim nNumSignalToggles As Integer
        Dim bNoCheck As Boolean

        ' Without voted signals every record is a candidate; otherwise only records voted for this
        ' direction.
        bNoCheck = (anVotedSig Is Nothing)
        nNumInputsTotal = mcolInputs.Count
        nNumInputs = CountInputs(mcolInputs, bLong)

        ' Row 0 holds the target and rows 1..nNumInputs the inputs; each column is one kept
        ' record.
        ReDim afFormatData(nNumInputs, nStartRec + nNumRec)
        ReDim asInfo(2, nStartRec + nNumRec)

        sSymbol = oSymbol.Symbol
        If oSymbol.SymbolType = enuSymbolType.enuSymbolTypeFund Then
            sSymbol = oSymbol.GetString("Commodity")
        End If

        For nRec As Integer = nStartRec To nStartRec + nNumRec - 1
            If bNoCheck OrElse IsVotedRec(nRec, anVotedSig, anVotedRec, bLong) Then
                ' A record is kept only if its trade ends inside the range: with nStartRec 10 and
                ' nNumRec 100, record 105 with 8 bars in trade reaches 113, which is past 110, so
                ' it is skipped.
                If nRec + anBarsInTrade(nRec) < nStartRec + nNumRec Then
                    ' >>> Skip record if the target cannot be computed

                    ' >>> Scan to make sure we don't have NaN's (happens when price data doesn't go far enough)
                    bNaN = Single.IsNaN(afTarget(nRec)) Or (afTarget(nRec) <= Single.MinValue) Or (afTarget(nRec) >= Single.MaxValue)
                    afData(0, nRec) = afTarget(nRec)
                    afFormatData(0, nRecUse) = afData(0, nRec)
                    nNumSignalToggles = 0
                    ' Inputs whose signal is the opposite direction are left out, which keeps the
                    ' column count equal to CountInputs for this direction.
                    For nInput = 1 To nNumInputsTotal
                        If CType(CType(mcolInputs.Item(nInput), TypeInput).nSignal, Integer) <> _
                            CType(IIf(bLong, OSUtility.enuAISignalType.enuShort, OSUtility.enuAISignalType.enuLong), Integer) Then
                            nNumSignalToggles += 1
                            afFormatData(nNumSignalToggles, nRecUse) = afData(nInput, nRec)

                            If afData(nInput, nRec) <= Single.MinValue Or afData(nInput, nRec) >= Single.MaxValue _
                            Or Single.IsNaN(afData(nInput, nRec)) Then
                                bNaN = True
                            End If
                        End If
                    Next

                    asInfo(0, nRecUse) = sSymbol
                    asInfo(1, nRecUse) = DateFormatToUS(oDP.Date(nRec))
                    asInfo(2, nRecUse) = DateFormatToUS(oDP.Date(nRec + anBarsInTrade(nRec)))

                    ' An unusable record is written but nRecUse does not advance, so the next kept
                    ' record overwrites its column.
                    If Not bNaN Then
                        nRecUse = nRecUse + 1
                    End If
                End If
            End If
        Next nRec
        If nRecUse = 0 Then
            FormatData = False
        Else
            ' Trailing unused columns are removed, so UBound of dimension 2 is the last kept
            ' record.
            ReDim Preserve afFormatData(nNumInputs, nRecUse - 1)
            ReDim Preserve asInfo(2, nRecUse - 1)
            FormatData = True
        End If
    End Function

    '/////////////////////////////////////////////////////////////////////////////////////////////////////
    Private Sub SaveDataToTable(ByVal bLong As Boolean, ByVal afData(,) As Single, ByVal asInfo(,) As String)
        ' Inserts one row per column of afData into the direction's sample table, numbering Rec
        ' after the samples already counted and setting Use to 0.
        Dim nColumns As Integer
        Dim sTableName As String
        Dim nInput As Integer
        Dim sSQL As String
        Dim nRow As Integer
        Dim nRecOffset As Integer
        Dim oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;" & _
            "Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;" & _
            "Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;" & _
            "Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;" & _
            "Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;" & _
            "Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;" & _
            "Persist Security Info=False;Data Source=" & Me.msStrategyPath)
        Dim nLastRec As Integer

        nLastRec = CInt(IIf(bLong, Me.mnLongSamples, Me.mnShortSamples))

        sTableName = Me.msUniqueID & CStr(IIf(bLong, "_Data-L", "_Data-S"))
        sSQL = "INSERT INTO [" & sTableName & "]"
        ' Dimension 1 holds the target and inputs, dimension 2 the records, so nColumns is the
        ' number of inputs and nRow the last record index.
        nColumns = UBound(afData, 1)
        nRow = UBound(afData, 2)

        sSQL &= " ([Rec], [Symbol], [Date], [TargetDate], [Target]"
        For nInput = 1 To nColumns
            sSQL &= ", [Input" & CStr(nInput) & "]"
        Next nInput
        sSQL &= ", [Use]) VALUES ('"

        oConn.Open()
        For nRecOffset = 0 To nRow
            Dim sLongSQL As String
            ' Rec continues after the stored count: with 100 samples stored, three new records get
            ' Rec 101, 102 and 103. Row 0 of afData then fills [Target] and rows 1..n fill
            ' Input1..Inputn.
            sLongSQL = sSQL & CStr(nLastRec + nRecOffset + 1) & "', '" & SQLFixup(asInfo(0, nRecOffset)) & "', '" & SQLFixup(asInfo(1, nRecOffset)) & "', '" & SQLFixup(asInfo(2, nRecOffset)) & "'"
            For nInput = 0 To nColumns
                sLongSQL = sLongSQL & ", " & NumericToUS(afData(nInput, nRecOffset))
            Next nInput
            sLongSQL = sLongSQL & ", 0)"
            oConn.ExecuteNonQuery(sLongSQL)
        Next nRecOffset
        oConn.Close()

        oConn.Dispose()
        oConn = Nothing
    End Sub

    ''' <summary>
    ''' Computes long and short scores for the range and, when voting signals are given, turns
    ''' scores that pass the cutoffs into a vote line and coupled orders. DoVoteProbe uses the probe
    ''' arguments to stop at its record and read back the score and prediction there.
    ''' </summary>
    Private Sub Score(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal tSettings As TypeAnalyzeSettings, ByVal oSignals As INSVotingSignals, ByVal nPeriodicity As enuPeriodicity, ByVal oSymbol As INSSymbol, ByRef nSignalProbe As enuSignals, ByRef nScoreProbe As Integer, ByRef fPrediction As Single, ByRef oProbe As CAIProbe, ByRef anScoreLong() As Short, ByRef anScoreShort() As Short)
        Dim anVotedSig() As Integer
        Dim anVotedRec() As Integer
        Dim aoLongProbes() As CAIProbe
        Dim aoShortProbes() As CAIProbe
        Dim aoCoupledOrders() As COrderStrategy = Nothing
        Dim nCurrentOrder As Integer
        Dim bLongSig As Boolean

        ' With data mining on no scores are produced and the ByRef arrays are left as passed.
        If Not Me.moLongNN.DataMining Then
            ReDim anScoreLong(nStartRec + nNumRec - 1)
            ReDim anScoreShort(nStartRec + nNumRec - 1)
            Dim afTargetLong(nStartRec + nNumRec - 1) As Single
            Dim afTargetShort(nStartRec + nNumRec - 1) As Single

            Dim oOrder() As COrderStrategy
            Dim bLongNet As Boolean, bShortNet As Boolean
            Dim bSignalsOK As Boolean

            ' Without an ARM2 licence for the symbol type the scores are not computed.
            If Not goSecurity.AuthorizedARM2(oDP.SymbolType) Then
                ' Without a licence the scores stay 0 and a vote line (when one is asked for) is empty.
                If oSignals IsNot Nothing Then oSignals.SetVoteLine(nPeriodicity, oDP.Compression, oDP.NumRec, 0, Nothing, Nothing, Nothing, Nothing, Nothing)
                Exit Sub
            End If

            If oSignals Is Nothing Then
                ' >>> We don't have signals
                bSignalsOK = True
            Else
                oSignals.VotedSignals(nPeriodicity, oDP.Compression, anVotedSig, anVotedRec, Nothing, Nothing, Nothing)

                oSignals.GetOrders(nPeriodicity, oDP.Compression, oOrder)
                ' With signals, bSignalsOK is True only when there are no child signals; otherwise
                ' voted records and orders decide.
                bSignalsOK = (oSignals.NumChildSignals <= 0)
            End If

            ' A direction is scored unless TrainFor limits training to the other direction.
            bLongNet = (Me.moLongNN.TrainFor <> CNeuralNetwork.enuTrainFor.enuShort)
            bShortNet = (Me.moShortNN.TrainFor <> CNeuralNetwork.enuTrainFor.enuLong)

            ' Scoring is skipped only when child signals exist but none were voted.
            If Not (bSignalsOK = False And anVotedRec Is Nothing) Then
                Dim oData(,) As Single 'Will collect the actual inputs...
                Dim abCertainty(,) As Boolean = Nothing

                ' UploadData fills oData per input and record (afData(i, rec) with inputs from 1)
                ' using the input scripts and the collected timeframes; abCertainty is filled as
                ' well.
                UploadData(Me.mcolInputs, Me.msStrategyPath, oDP, nStartRec, nNumRec, Me.msVBARootName & "Input",
                        oData, abCertainty, OSUtility.enuAIType.eNeuralNet, False, Me.mcolTimeframes)
                If bLongNet AndAlso Not oData Is Nothing Then
                    AssignScore(True, oDP, nStartRec, nNumRec, anVotedSig, anVotedRec,
                        anScoreLong, afTargetLong, oData, oSymbol, oSignals, tSettings)
                End If

                If bShortNet AndAlso Not oData Is Nothing Then
                    AssignScore(False, oDP, nStartRec, nNumRec, anVotedSig, anVotedRec,
                        anScoreShort, afTargetShort, oData, oSymbol, oSignals, tSettings)
                End If

                Dim nSignalsPerOrder As Integer
                Dim anSigDates() As Integer
                Dim anSigType() As Integer
                Dim oTmpOrder As COrderStrategy

                If Not oOrder Is Nothing Then
                    For Each oTmpOrder In oOrder
                        ' With orders, FilterByOrder decides from the scores or predictions and
                        ' the cutoffs whether an order is kept; each kept order adds its signal,
                        ' entry and exit records to the vote line.
                        If FilterByOrder(oTmpOrder, afTargetLong, anScoreLong, afTargetShort, anScoreShort,
                                Me.mbTargetCutoff, Me.mfLongCutoff, Me.mfShortCutoff) Then
                            AddSignal(oTmpOrder.nSigEntryRec, oTmpOrder.bLong, anSigDates, anSigType, nSignalsPerOrder)
                            AddSignalFromOrder(anVotedRec, anVotedSig, oTmpOrder.nEntryRec, oTmpOrder.nEntryExecution, anSigDates, anSigType, nSignalsPerOrder)
                            AddSignalFromOrder(anVotedRec, anVotedSig, oTmpOrder.nSigExitRec, oTmpOrder.nExitExecution, anSigDates, anSigType, nSignalsPerOrder)
                            If oTmpOrder.nSigExitRec <> oTmpOrder.nExitRec Then
                                AddSignalFromOrder(anVotedRec, anVotedSig, oTmpOrder.nExitRec, oTmpOrder.nExitExecution, anSigDates, anSigType, nSignalsPerOrder)
                            End If

                            ' Kept orders are collected with their entry score in nADV, taken from
                            ' the score array of their own direction.
                            ReDim Preserve aoCoupledOrders(nCurrentOrder)
                            aoCoupledOrders(nCurrentOrder) = oTmpOrder
                            If oTmpOrder.bLong Then
                                aoCoupledOrders(nCurrentOrder).nADV = anScoreLong(oTmpOrder.nSigEntryRec)
                            Else
                                aoCoupledOrders(nCurrentOrder).nADV = anScoreShort(oTmpOrder.nSigEntryRec)
                            End If
                            nCurrentOrder += 1
                            ' For a probe the loop stops at the order whose signal is on the
                            ' probed record, so bLongSig holds that order's direction.
                            If Not oProbe Is Nothing AndAlso oProbe.Rec = oTmpOrder.nSigEntryRec Then
                                bLongSig = oTmpOrder.bLong
                                Exit For
                            End If
                        End If
                    Next oTmpOrder
                Else
                    For nRec As Integer = nStartRec To nStartRec + nNumRec - 1
                        If bSignalsOK Then
                            Dim bLong As Boolean, bShort As Boolean
                            ' Without orders, both directions are tested against their cutoffs;
                            ' when both pass, the higher value wins and a tie goes to long. Scores
                            ' 70 and 70 with cutoffs 50 give a long signal; long 40 with short 60
                            ' gives a short signal.
                            bLong = bLongNet AndAlso _
                                    CSng(IIf(Me.mbTargetCutoff, afTargetLong(nRec), anScoreLong(nRec))) >= Me.mfLongCutoff
                            bShort = bShortNet AndAlso _
                                    CSng(IIf(Me.mbTargetCutoff, afTargetShort(nRec), anScoreShort(nRec))) >= Me.mfShortCutoff
                            If bLong AndAlso ((Not bShort) OrElse CBool(IIf(Me.mbTargetCutoff, afTargetLong(nRec) >= afTargetShort(nRec), _
                                    anScoreLong(nRec) >= anScoreShort(nRec)))) Then
                                AddSignal(nRec, True, anSigDates, anSigType, nSignalsPerOrder)
                                If Not oProbe Is Nothing AndAlso oProbe.Rec = nRec Then
                                    bLongSig = True
                                    Exit For
                                End If
                            ElseIf bShort Then
                                AddSignal(nRec, False, anSigDates, anSigType, nSignalsPerOrder)
                                If Not oProbe Is Nothing AndAlso oProbe.Rec = nRec Then
                                    Exit For
                                End If
                            End If
                        ElseIf IsVotedRec(nRec, anVotedSig, anVotedRec, True) Then
                            ' >>> This is probably only called in Analyze()
                            If bLongNet AndAlso _
                                    CSng(IIf(Me.mbTargetCutoff, afTargetLong(nRec), anScoreLong(nRec))) >= Me.mfLongCutoff Then
                                AddSignal(nRec, True, anSigDates, anSigType, nSignalsPerOrder)
                                If Not oProbe Is Nothing AndAlso oProbe.Rec = nRec Then
                                    bLongSig = True
                                    Exit For
                                End If
                            End If
                        ElseIf IsVotedRec(nRec, anVotedSig, anVotedRec, False) Then
                            If bShortNet AndAlso _
                                CSng(IIf(Me.mbTargetCutoff, afTargetShort(nRec), anScoreShort(nRec))) >= Me.mfShortCutoff Then
                                AddSignal(nRec, False, anSigDates, anSigType, nSignalsPerOrder)
                                If Not oProbe Is Nothing AndAlso oProbe.Rec = nRec Then
                                    Exit For
                                End If
                            End If
                        End If
                    Next nRec
                End If

                If Not oSignals Is Nothing Then
                    If anSigType Is Nothing Then
                        ' An empty signal list still sets a vote line, with no signals.
                        oSignals.SetVoteLine(nPeriodicity, oDP.Compression, oDP.NumRec, 0, Nothing, Nothing, Nothing, Nothing, Nothing)
                    Else
                        oSignals.SetVoteLine(nPeriodicity, oDP.Compression, oDP.NumRec, anSigType.Length, anSigDates, anSigType, Nothing, anScoreLong, anScoreShort)
                        If Not aoCoupledOrders Is Nothing Then
                            oSignals.SetOrders(nPeriodicity, oDP.Compression, aoCoupledOrders.Length, aoCoupledOrders)
                        End If
                        ' The probe values are filled only when the probed record ended up as a
                        ' signal of the chosen direction.
                        If Not oProbe Is Nothing AndAlso IsVotedRec(oProbe.Rec, anSigDates, anSigType, bLongSig) Then
                            oProbe.LongSig = bLongSig
                            nSignalProbe = CType(IIf(oProbe.LongSig, enuSignals.enuSignalsLong, enuSignals.enuSignalsShort), enuSignals)
                            If bLongNet AndAlso oProbe.LongSig Then
                                oProbe = aoLongProbes(oProbe.Rec)
                                fPrediction = afTargetLong(oProbe.Rec)
                                nScoreProbe = CType(anScoreLong.GetValue(oProbe.Rec), Integer)
                            ElseIf bShortNet Then
                                oProbe = aoShortProbes(oProbe.Rec)
                                fPrediction = afTargetShort(oProbe.Rec)
                                nScoreProbe = CType(anScoreShort.GetValue(oProbe.Rec), Integer)
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub

#End Region

#Region " Optimization "
    '/////////////////////////////////////////////////////////////////////////////////////////////////////
    Private Sub CollectData(ByVal oDP As COTDPBase, ByVal oSymbol As INSSymbol, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal tSettings As TypeAnalyzeSettings, ByVal oSignals As INSVotingSignals, ByVal oResult As CVotingResultBase)
        ' Builds training samples for both directions: uploads the inputs, computes each target,
        ' keeps the usable records and appends them to the sample tables.
        Dim anVotedSig() As Integer
        Dim anVotedRec() As Integer
        Dim aoSig() As Short, ao2Sig() As Short
        Dim oData(,) As Single
        Dim afTargetLong() As Single
        Dim afTargetShort() As Single
        Dim anBarsInTradeLong() As Integer, anBarsInTradeShort() As Integer
        Dim afFormatDataLong(,) As Single
        Dim ao2FormatDataShort(,) As Single
        Dim aoInfoLong(,) As String, ao2InfoShort(,) As String
        Dim nStartRec As Integer, nNumRec As Integer

        modAIUtils.GetTrainingPeriod(Me.moLongNN.LastDate, Me.moLongNN.BarsPriorTo, Me.moLongNN.BackTest, oDP, lStartRec,
            lNumRec, tSettings, Me.moLongNN.WarmUp, nStartRec, nNumRec)

        ' The last two arrays returned by VotedSignals are passed on as the long and short score
        ' arrays when targets are computed.
        oSignals.VotedSignals(oDP.Periodicity, oDP.Compression, anVotedSig, anVotedRec, Nothing, aoSig, ao2Sig)

        Dim nTrainStartRec As Integer
        Dim nTrainNumRec As Integer

        ' Dynamic networks use every record after the warm-up, since windows are cut later; static
        ' networks use the training period from GetTrainingPeriod.
        If Me.moLongNN.Dynamic Then
            nTrainStartRec = CType(moLongNN.WarmUp, Integer)
            nTrainNumRec = lNumRec - nTrainStartRec
        Else
            nTrainStartRec = nStartRec
            nTrainNumRec = nNumRec
        End If

        ' Nothing is collected when UploadData fails; each direction is then processed only if
        ' TrainFor allows it.
        If UploadData(Me.mcolInputs, Me.msStrategyPath, oDP, nTrainStartRec, nTrainNumRec,
                Me.msVBARootName & "Input", oData, Nothing, OSUtility.enuAIType.eNeuralNet, False, Me.mcolTimeframes) Then
            If Me.moLongNN.TrainFor <> CNeuralNetwork.enuTrainFor.enuShort Then
                CalculateTarget(True, oDP, oSymbol, nTrainStartRec, nTrainNumRec, afTargetLong, anBarsInTradeLong, tSettings, oResult, aoSig, ao2Sig)
                If FormatData(True, oDP, oSymbol, nTrainStartRec, nTrainNumRec, anVotedSig, anVotedRec, oData, afTargetLong,
                        anBarsInTradeLong, afFormatDataLong, aoInfoLong) Then
                    Call SaveDataToTable(True, afFormatDataLong, aoInfoLong)
                End If
            End If

            If Me.moShortNN.TrainFor <> CNeuralNetwork.enuTrainFor.enuLong Then
                CalculateTarget(False, oDP, oSymbol, nTrainStartRec, nTrainNumRec, afTargetShort, anBarsInTradeShort, tSettings, oResult, aoSig, ao2Sig)
                If FormatData(False, oDP, oSymbol, nTrainStartRec, nTrainNumRec, anVotedSig, anVotedRec, oData, afTargetShort,
                        anBarsInTradeShort, ao2FormatDataShort, ao2InfoShort) Then
                    Call SaveDataToTable(False, ao2FormatDataShort, ao2InfoShort)
                End If
            End If
        End If

    End Sub

    '/////////////////////////////////////////////////////////////////////////////////////////////////////
    Private Sub CalculateActualScore(ByVal oDP As INSDP, ByVal nEndRec As Integer, ByVal oSymbol As INSSymbol, _
            ByVal tSettings As TypeAnalyzeSettings, ByVal oResult As CVotingResultBase, ByVal bLong As Boolean, _
            ByVal anScore() As Short, ByRef afActualValue() As Single, ByRef afActualScore() As Single)

        ' Computes, for each record up to nEndRec that has a network, the target value that
        ' actually happened and a score on the same scale as the network's; arrays are indexed by
        ' record.
        Dim nBarsInTrade(nEndRec) As Integer
        Dim oTargetNN As CNeuralNetwork
        ReDim afActualValue(nEndRec)
        ReDim afActualScore(nEndRec)

        ' Stops are reinitialized from the INI before targets are computed, so the trades match
        ' the stored stop settings.
        tSettings.bOptimized = True
        Dim oIni As New CIni(Me.msStrategyPath, Me.msUniqueID)

        InitStops(oIni, Me.msStrategyPath, Me.moTradePlans, Me.moStops, Me.moStopNBar, Me.moStopNPP, Me.mbTradePlan, True)
        oIni.Dispose()

        Dim dTmp As Date

        'Get the right network
        For nRec As Integer = 0 To nEndRec
            ' Only individual 0 is looked up; a record without a network keeps 0 for both values.
            oTargetNN = Me.LoadLocalNetwork(bLong, oSymbol, oDP, oDP.Date(nRec), 0, dTmp)
            If Not oTargetNN Is Nothing Then
                CalculateTargetPerRecord(bLong, oDP, oSymbol, nRec, nBarsInTrade, afActualValue, tSettings, oResult, anScore, anScore)
                If Not Single.IsNaN(afActualValue(nRec)) Then
                    ' Hurst values are multiplied by 100; the listed range-like types are kept
                    ' raw; the others go through the network's Rescale for its output position and
                    ' are multiplied by 100, like the network's own output.
                    If Me.mnTargetType = CNeuralNetwork.enuTargetType.enuHurstExponent Then
                        afActualScore(nRec) = afActualValue(nRec) * 100
                    ElseIf (Me.mnTargetType = CNeuralNetwork.enuTargetType.enuDirection _
                            Or Me.mnTargetType = CNeuralNetwork.enuTargetType.enuDirectionChanges _
                            Or Me.mnTargetType = CNeuralNetwork.enuTargetType.enuRange _
                            Or Me.mnTargetType = CNeuralNetwork.enuTargetType.enuNetRange _
                            Or Me.mnTargetType = CNeuralNetwork.enuTargetType.enuOmniLanguageFormula _
                            Or Me.mnTargetType = CNeuralNetwork.enuTargetType.enuRangeSignChanges _
                            Or Me.mnTargetType = CNeuralNetwork.enuTargetType.enuTickProfit _
                            Or Me.mnTargetType = CNeuralNetwork.enuTargetType.enuPositiveTickProfit) Then
                        afActualScore(nRec) = afActualValue(nRec)
                    Else
                        afActualScore(nRec) = oTargetNN.Rescale(CDbl(afActualValue(nRec)), oTargetNN.Inputs) * 100
                    End If
                End If
            End If
        Next
    End Sub

    Public Sub DoAssistant(ByVal oDP As INSDP, ByVal oResult As CVotingResultBase)

        Dim sMsg As String

    End Sub

    '/////////////////////////////////////////////////////////////////////////////////////////////////////
    Public Sub DoVoteProbe(ByVal oDP As CNSDPBase, ByVal oSignals As CVotingSignalsBase, ByVal nRec As Integer, ByVal oSymbol As INSSymbol, ByVal oResult As CVotingResultBase)
        Dim sNativeInfo As String = String.Empty
        Try
            Dim bLongNetExists As Boolean
            Dim bShortNetExists As Boolean
            Dim bShortGridExists As Boolean
            Dim bShortCertaintyExists As Boolean
            Dim bLongCertaintyExists As Boolean
            Dim bLongGridExists As Boolean

            ' Records outside the data are ignored.
            If nRec > oDP.NumRec - 1 Or nRec < 0 Then
                Exit Sub
            End If
            Dim oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;" & _
                   "Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;" & _
                   "Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;" & _
                   "Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;" & _
                   "Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;" & _
                   "Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;" & _
                   "Persist Security Info=False;Data Source=" & Me.msStrategyPath)

            oConn.Open()
            moLongNN.CheckNetworkExistance(oConn, Me.msUniqueID, bLongNetExists, bShortNetExists, _
                bLongCertaintyExists, bLongGridExists, bShortCertaintyExists, bShortGridExists)
            oConn.Close()
            oConn.Dispose()

            ' Without a stored long or short network a message is shown and nothing else happens.
            If bLongNetExists = False And bShortNetExists = False Then
                MsgBox(TL("No trained network!"), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, TL("Neural Network Probe"))
                Exit Sub
            End If

            Dim nAlgoProbe As enuSignals
            Dim nScoreProbe As Integer
            Dim fPrediction As Single
            Dim oProbe As New CAIProbe
            oProbe.Rec = nRec
            ' Scoring the whole series with a probe gives the signal direction, score and
            ' prediction at the probed record.
            Call Score(oDP, 0, oDP.NumRec, Nothing, oSignals, oDP.Periodicity, oSymbol, nAlgoProbe, nScoreProbe, fPrediction, _
                oProbe, Nothing, Nothing)
            oProbe.LongSig = CBool(IIf(nAlgoProbe = enuSignals.enuSignalsLong, True, False))

            ' With no results in the probe there is nothing to display.
            If oProbe.AIResults.Count = 0 Then Exit Sub

            Dim n As Integer
            ' AIResults hold one entry per input that applies to the probe's direction, so n only
            ' advances for those inputs; boolean-type inputs are marked as boolean operators.
            For i As Integer = 0 To mcolInputs.Count - 1
                Dim oInput As TypeInput
                oInput = CType(mcolInputs.Item(i + 1), TypeInput)
                If (oProbe.LongSig And (Not oInput.nSignal = OSUtility.enuAISignalType.enuShort)) _
                    Or ((Not oProbe.LongSig) And (Not oInput.nSignal = OSUtility.enuAISignalType.enuLong)) Then
                    ' >>> Only check what matters: boolean operator
                    If oInput.nType = OSUtility.enuAIMeasurementType.enuBoolean Then
                        CType(oProbe.AIResults(n), CAIResult).BoolOperator = True
                    Else
                        CType(oProbe.AIResults(n), CAIResult).BoolOperator = False
                    End If
                    n += 1
                End If
            Next i

            Dim fScore() As Single
            Dim fActualScore() As Single
            Dim sInfo As String
            Dim sLongInfo As String
            Dim sShortInfo As String
            Dim dEndDate As Date
            Dim tSettings As TypeAnalyzeSettings
            Dim anVotedSig() As Integer
            Dim anVotedRec() As Integer
            Dim asBLOBInfo() As Short
            Dim asBLOBData() As Short
            Dim oNet As CNeuralNetwork

            oSignals.VotedSignals(oDP.Periodicity, oDP.Compression, anVotedSig, anVotedRec, Nothing, asBLOBInfo, asBLOBData)

            ' The long network is probed for a long signal, otherwise the short one; actual scores
            ' come from the matching array returned by VotedSignals.
            If nAlgoProbe = enuSignals.enuSignalsLong Then
                Call CalculateActualScore(oDP, nRec, oSymbol, tSettings, oResult, True, asBLOBInfo, fScore, fActualScore)

                oNet = LoadLocalNetwork(True, oSymbol, oDP, oDP.Date(nRec), 0, dEndDate)

                If oNet Is Nothing Then
                    MsgBox(TL("No trained network!"), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, TL("Neural Network Probe"))
                    Exit Sub
                End If
                Call moLongNN.GetNetworkInfo(Me.msStrategyPath, Me.msUniqueID, oDP.Symbol, dEndDate, 0, bLongNetExists, bShortNetExists, sInfo, sShortInfo, oNet, Nothing)
            Else
                Call CalculateActualScore(oDP, nRec, oSymbol, tSettings, oResult, False, asBLOBData, fScore, fActualScore)

                oNet = LoadLocalNetwork(False, oSymbol, oDP, oDP.Date(nRec), 0, dEndDate)

                If oNet Is Nothing Then
                    MsgBox(TL("No trained network!"), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, TL("Neural Network Probe"))
                    Exit Sub
                End If
                Call moShortNN.GetNetworkInfo(Me.msStrategyPath, Me.msUniqueID, oDP.Symbol, dEndDate, 0, bLongNetExists, bShortNetExists, sLongInfo, sInfo, Nothing, oNet)
            End If

            ' For clusters a fixed description replaces the single network's info, since the shown
            ' values are cluster results.
            If Me.moLongNN.Cluster Then
                sInfo = "A cluster of " & CStr(Me.moLongNN.NumIndividuals) & " neural networks was trained." & vbCrLf & _
                        "Cluster score and prediction are displayed."
            End If
            ' The actual score is shown as an integer, so CInt rounds it to the nearest even value
            ' on a half.
            Dim frmProbe As New frmBlockScoringProbe(nAlgoProbe, nScoreProbe, Me.mcolInputs, sInfo, _
                        Me.mnTargetType, Me.moStopNBar, Me.moStopNPP, oProbe, fPrediction, fScore(nRec), CInt(fActualScore(nRec)))
            frmProbe.ShowDialog()
            frmProbe.Dispose()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub
#End Region

    '/////////////////////////////////////////////////////////////////////////////////////////////////////
    Private Sub CheckVersion(ByVal oIni As CIni, ByVal oConn As CADOConnection)
        ' Upgrades the stored data one version step at a time; each If tests the label the
        ' previous step just set, so one call carries an old file through every later step in
        ' order.
        Dim sVersion As String

        'UpdateVersion had to be moved here from OnPostLoad() due to a change in the way autoparam
        'strategies are loaded
        modSDK.UpdateVersion(oIni)

        sVersion = oIni.LoadData("General", "StrategyVersion", "")
        ' Example: a file labelled "2005 R1" runs the R1-to-R2E step, then the 2006, 2007 R3A,
        ' 2007 R4O and 2011 R3G steps. The label is saved after each step, so a failure partway
        ' resumes from the last completed step on the next load.
        If String.Compare(sVersion, "2004 R1", True) = 0 Then
            ConvertFrom2004R1to2004R2(oConn)
            sVersion = "2004 R2"
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

        If String.Compare(sVersion, "2004 R2", True) = 0 Then
            ConvertFrom2004R2to2004R3(oConn)
            sVersion = "2004 R3"
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

        If String.Compare(sVersion, "2004 R3", True) = 0 Then
            ConvertFrom2004R3to2005R1(oConn)
            sVersion = "2005 R1"
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

        If String.Compare(sVersion, "2005 R1", True) = 0 Then
            ConvertFrom2005R1to2005R2E(oConn)
            sVersion = "2005 R2E"
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

        If String.Compare(sVersion, "2005 R2E", True) = 0 Then
            ConvertFrom2005R2Eto2006R1(oConn, oIni)
            sVersion = "2006 R1"
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

        If String.Compare(sVersion, "2006 R1", True) = 0 Then
            ConvertFrom2006R1to2007R3A(oConn)
            sVersion = "2007 R3A"
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

        If String.Compare(sVersion, "2007 R3A", True) = 0 Then
            ConvertFrom2007R3Ato2007R4O(oConn)
            sVersion = "2007 R4O"
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

        If String.Compare(sVersion, "2007 R4O", True) = 0 Then
            modAIUtils.ConvertTo2011R3G(oConn, Me.msUniqueID & INPUTS_TABLE)
            sVersion = "2011 R3G"
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

    End Sub

#Region " Conversion functions "
    Private Sub ConvertFrom2004R1to2004R2(ByVal oConn As CADOConnection)
        Dim sTable As String
        Dim sSQL As String
        sTable = Me.msUniqueID & "_Inputs"
        ' If the first field already exists the whole conversion is logged and skipped, including
        ' the second field.
        If oConn.FieldExists(sTable, "NumBarsAgo1") Then
            modOTError.Log("ConvertFrom2004R1to2004R2: field NumBarsAgo1 already exists in " & sTable)
            Exit Sub ' Already added
        End If
        sSQL = "ALTER TABLE [" & sTable & "] ADD [NumBarsAgo1] TEXT(255) NOT NULL"
        oConn.ExecuteNonQuery(sSQL)
        sSQL = "UPDATE [" & sTable & "] SET [NumBarsAgo1] = 0"
        oConn.ExecuteNonQuery(sSQL)

        If oConn.FieldExists(sTable, "NumBarsAgo2") Then
            modOTError.Log("ConvertFrom2004R1to2004R2: field NumBarsAgo2 already exists in " & sTable)
            Exit Sub ' Already added
        End If
        sSQL = "ALTER TABLE [" & sTable & "] ADD [NumBarsAgo2] TEXT(255) NOT NULL"
        oConn.ExecuteNonQuery(sSQL)
        ' The old NumBarsAgo value moves into NumBarsAgo2 before the old column is dropped;
        ' NumBarsAgo1 starts at 0.
        sSQL = "UPDATE [" & sTable & "] SET [NumBarsAgo2] = [NumBarsAgo]"
        oConn.ExecuteNonQuery(sSQL)
        sSQL = "ALTER TABLE [" & sTable & "] DROP [NumBarsAgo]"
        oConn.ExecuteNonQuery(sSQL)
    End Sub

    Private Sub ConvertFrom2004R2to2004R3(ByVal oConn As CADOConnection)
        Dim sTable As String
        Dim sSQL As String
        Dim sName As String

        sName = ""

        sTable = Me.msUniqueID & "_Measurements"
        ' Each added column is filled with a default so NOT NULL holds for existing rows; finding
        ' a column already present logs and ends the whole conversion at that point.
        If oConn.FieldExists(sTable, "Symbol") Then
            modOTError.Log("ConvertFrom2004R2to2004R3: field Symbol already exists in " & sTable)
            Exit Sub ' Already added
        End If
        sSQL = "ALTER TABLE [" & sTable & "] ADD [Symbol] TEXT(255) NOT NULL"
        oConn.ExecuteNonQuery(sSQL)
        sSQL = "UPDATE [" & sTable & "] SET [Symbol] = ''" & sName
        oConn.ExecuteNonQuery(sSQL)

        If oConn.FieldExists(sTable, "Timeframe") Then
            modOTError.Log("ConvertFrom2004R2to2004R3: field Timeframe already exists in " & sTable)
            Exit Sub ' Already added
        End If
        sSQL = "ALTER TABLE [" & sTable & "] ADD [Timeframe] INT NOT NULL"
        oConn.ExecuteNonQuery(sSQL)
        sSQL = "UPDATE [" & sTable & "] SET [Timeframe] = 0"
        oConn.ExecuteNonQuery(sSQL)

        sTable = Me.msUniqueID & "_Inputs"
        If oConn.FieldExists(sTable, "Normalization") Then
            modOTError.Log("ConvertFrom2004R2to2004R3: field Normalization already exists in " & sTable)
            Exit Sub ' Already added
        End If
        sSQL = "ALTER TABLE [" & sTable & "] ADD [Normalization] TEXT(255) NOT NULL"
        oConn.ExecuteNonQuery(sSQL)
        sSQL = "UPDATE [" & sTable & "] SET [Normalization] = ''" & sName
        oConn.ExecuteNonQuery(sSQL)
    End Sub

    Private Sub ConvertFrom2004R3to2005R1(ByVal oConn As CADOConnection)
        ' #1) Update Moving Averages
        Dim i As Integer
        Dim j As Integer
        Dim asConvertFrom() As String
        Dim asConvertFrom2() As String
        Dim asConvertTo() As String
        Dim oDT As DataTable
        Dim sSQL As String
        Dim nTypes() As enuMAType
        Dim sMeasTable As String, sParamTable As String
        Dim sName As String

        ' The four moving-average variants become one "Moving Average" measurement with a Type
        ' parameter; the order of asConvertFrom matches nTypes, so index 1 ("Simple") stores the
        ' Simple type.
        ReDim asConvertFrom(3)
        asConvertFrom(0) = "Moving Average (Exponential)"
        asConvertFrom(1) = "Moving Average (Simple)"
        asConvertFrom(2) = "Moving Average (Triangular)"
        asConvertFrom(3) = "Moving Average (Weighted)"

        ReDim asConvertFrom2(2)
        asConvertFrom2(0) = "Highest High Price Indicator"
        asConvertFrom2(1) = "Highest Volume Indicator"
        asConvertFrom2(2) = "Lowest Low Price Indicator"

        ReDim asConvertTo(2)
        asConvertTo(0) = "Highest High Price"
        asConvertTo(1) = "Highest Volume"
        asConvertTo(2) = "Lowest Low Price"

        ReDim nTypes(3)
        nTypes(0) = enuMAType.enuExponential
        nTypes(1) = enuMAType.enuSimple
        nTypes(2) = enuMAType.enuTriangular
        nTypes(3) = enuMAType.enuWeighted

        sMeasTable = Me.msUniqueID & "_Measurements"
        sParamTable = Me.msUniqueID & "_Parameters"
        For i = 0 To asConvertFrom.Length - 1
            sSQL = "SELECT * FROM [" & sMeasTable & "] WHERE Measurement='" & SQLFixup(asConvertFrom(i)) & "'"
            oDT = oConn.GetDataTable(sSQL, sMeasTable)
            If oDT.Rows.Count > 0 Then
                For j = 0 To oDT.Rows.Count - 1
                    sName = CStr(oDT.Rows(j).Item("Name"))
                    ' Periods moves to parameter index 1 and the new Type parameter takes index 0.
                    sSQL = "UPDATE [" & sParamTable & "] SET Parameter = 1 WHERE Name='" & SQLFixup(sName) & "' AND ParameterName='Periods'"
                    oConn.ExecuteNonQuery(sSQL)
                    sSQL = "INSERT INTO [" & sParamTable & "] ([Name], [Parameter], [ParameterName], [Value]) VALUES (" & _
                            "'" & SQLFixup(sName) & "'" & _
                            ", 0" & _
                            ", '" & SQLFixup("Type") & "'" & _
                            ", " & NumericToUS(CInt(nTypes(i))) & _
                            ")"
                    oConn.ExecuteNonQuery(sSQL)
                Next j
                sSQL = "UPDATE [" & sMeasTable & "] SET Measurement = 'Moving Average' WHERE Measurement='" & SQLFixup(asConvertFrom(i)) & "'"
                oConn.ExecuteNonQuery(sSQL)
            End If
            oDT.Dispose()
        Next i
        ' The three indicator names are renamed by position: index i of asConvertFrom2 becomes
        ' index i of asConvertTo.
        For i = 0 To asConvertFrom2.Length - 1
            sSQL = "SELECT * FROM [" & sMeasTable & "] WHERE Measurement='" & SQLFixup(asConvertFrom2(i)) & "'"
            oDT = oConn.GetDataTable(sSQL, sMeasTable)
            If oDT.Rows.Count > 0 Then
                For j = 0 To oDT.Rows.Count - 1
                    Dim sFrom As String
                    Dim sTo As String
                    sFrom = SQLFixup(asConvertFrom2(i))
                    sTo = SQLFixup(asConvertTo(i))
                    sSQL = "UPDATE [" & sMeasTable & "] SET [" & sMeasTable & "].[Measurement] = '" & sTo & "' WHERE ((([" & sMeasTable & "].[Measurement])='" & sFrom & "'));"
                    oConn.ExecuteNonQuery(sSQL)
                Next j
            End If
            oDT.Dispose()
        Next i
    End Sub

    ''' <summary>
    ''' Reverses the earlier merge: each "Moving Average" gets back its own variant name from its
    ''' stored Type, the Type row is deleted and Periods returns to index 0.
    ''' </summary>
    Private Sub ConvertFrom2005R1to2005R2E(ByVal oConn As CADOConnection)
        ' #1) Update Moving Averages
        Dim asConvertFrom() As String
        Dim sSQL As String
        Dim oDT As DataTable, oDT2 As DataTable
        Dim sMeasTable As String, sParamTable As String

        ReDim asConvertFrom(3)
        asConvertFrom(0) = "Moving Average (Exponential)"
        asConvertFrom(1) = "Moving Average (Simple)"
        asConvertFrom(2) = "Moving Average (Triangular)"
        asConvertFrom(3) = "Moving Average (Weighted)"

        sMeasTable = Me.msUniqueID & "_Measurements"
        sParamTable = Me.msUniqueID & "_Parameters"

        If oConn.TableExists(sMeasTable) Then
            sSQL = "SELECT * FROM [" & sMeasTable & "] WHERE [Measurement]='" & "Moving Average" & "'"
            oDT = oConn.GetDataTable(sSQL, sMeasTable)
            If oDT.Rows.Count > 0 Then
                Dim sName As String
                Dim nType As Integer
                For nCount As Integer = 0 To oDT.Rows.Count - 1
                    sName = CStr(oDT.Rows(nCount).Item("Name"))
                    sSQL = "SELECT * FROM [" & sParamTable & "] WHERE [Name] = '" & SQLFixup(sName) & "' AND ParameterName = 'Type'"
                    oDT2 = oConn.GetDataTable(sSQL, sParamTable)
                    If oDT2.Rows.Count > 0 Then
                        ' The stored Type indexes asConvertFrom, so 1 gives "Moving Average
                        ' (Simple)" and 3 gives "Moving Average (Weighted)".
                        nType = CInt(oDT2.Rows(0).Item("Value"))

                        sSQL = "DELETE * FROM [" & sParamTable & "] WHERE [Name] = '" & SQLFixup(sName) & "' AND [ParameterName] = 'Type'"
                        oConn.ExecuteNonQuery(sSQL)

                        sSQL = "UPDATE [" & sParamTable & "] SET Parameter = 0 WHERE Name='" & SQLFixup(sName) & "' AND ParameterName='Periods'"
                        oConn.ExecuteNonQuery(sSQL)
                        sSQL = "UPDATE [" & sMeasTable & "] SET [Measurement] = '" & SQLFixup(asConvertFrom(nType)) & "' WHERE Name='" & SQLFixup(sName) & "'"
                        oConn.ExecuteNonQuery(sSQL)
                    End If
                    oDT2.Dispose()
                Next nCount
            End If
            oDT.Dispose()
        End If
    End Sub

    Private Sub ConvertFrom2005R2Eto2006R1(ByVal oConn As CADOConnection, ByVal oIni As CIni)
        Dim oDT As DataTable

        ' Missing input tables are created in their older layout first, and ConvertToOT2006 then
        ' converts the older tables into them.
        If Not oConn.TableExists(Me.msUniqueID & INPUTS_TABLE) Then
            CreateNNInputsTable2006(oConn)
        End If

        If Not oConn.TableExists(Me.msUniqueID & SYSTEMPARAMS_TABLE) Then
            CreateSystemParamsTable(oConn)
        End If

        ConvertToOT2006(oConn, Me.msUniqueID, False, msStrategyPath)

        If oConn.TableExists(Me.msUniqueID & "_Settings") Then
            ' The first settings row supplies both networks; values that older files stored once
            ' are written to both the Long and the Short keys.
            oDT = oConn.GetDataTable("SELECT * FROM [" & Me.msUniqueID & "_Settings] ORDER BY Automatic ASC", Me.msUniqueID & "_Settings")

            If oDT.Rows.Count > 0 Then
                oIni.SaveData("Settings", "AutomaticLong", CBool(oDT.Rows(0)("Automatic")))
                oIni.SaveData("Settings", "AutomaticShort", CBool(oDT.Rows(0)("Automatic")))
                oIni.SaveData("Settings", "TrainFor", CInt(oDT.Rows(0)("TrainFor")))
                oIni.SaveData("Settings", "InputsLong", CInt(oDT.Rows(0)("NoOfInputs")))
                oIni.SaveData("Settings", "InputsShort", CInt(oDT.Rows(0)("NoOfInputs")))
                oIni.SaveData("Settings", "ExtraLayerLong", CBool(oDT.Rows(0)("ExtraLayer")))
                oIni.SaveData("Settings", "ExtraLayerShort", CBool(oDT.Rows(0)("ExtraLayer")))
                oIni.SaveData("Settings", "HiddenNeuronsLong", CInt(oDT.Rows(0)("NoOfHidNeu")))
                oIni.SaveData("Settings", "HiddenNeuronsShort", CInt(oDT.Rows(0)("NoOfHidNeu")))
                oIni.SaveData("Settings", "HiddenNeuronsExtraLong", CInt(oDT.Rows(0)("NoOfHidNeu2")))
                oIni.SaveData("Settings", "HiddenNeuronsExtraShort", CInt(oDT.Rows(0)("NoOfHidNeu2")))
                oIni.SaveData("Settings", "MaxSamplesLong", CInt(oDT.Rows(0)("MaxSamples")))
                oIni.SaveData("Settings", "MaxSamplesShort", CInt(oDT.Rows(0)("MaxSamples")))
                oIni.SaveData("Convergence", "Epochs", CInt(oDT.Rows(0)("NumEpochs")))
                oIni.SaveData("Convergence", "Precision", CInt(oDT.Rows(0)("Precision")))
                ' The older flag has the opposite meaning, so BackTest is stored as its negation.
                oIni.SaveData("TrainPeriod", "BackTest", Not CBool(oDT.Rows(0)("TrainPeriod")))
                oIni.SaveData("TrainPeriod", "NumBars", CInt(oDT.Rows(0)("BarsPriorTo")))
                oIni.SaveData("TrainPeriod", "LastDate", CDate(oDT.Rows(0)("LastDate")))
                oIni.SaveData("Settings", "Global", CBool(oDT.Rows(0)("Global")))
            End If
            oDT.Dispose()
            oDT = Nothing

            ' New templates load the values just written, and the old settings table is dropped.
            moLongNN = New CNeuralNetwork
            moLongNN.Path = Me.msStrategyPath
            LoadINISettings(moLongNN, oIni, True)

            moShortNN = New CNeuralNetwork
            moShortNN.Path = Me.msStrategyPath
            LoadINISettings(moShortNN, oIni, False)

            oConn.ExecuteNonQuery("DROP TABLE [" & Me.msUniqueID & "_Settings]")
        End If
    End Sub

    Private Sub ConvertFrom2006R1to2007R3A(ByVal oConn As CADOConnection)
        'Convert Noisy networks to use a grid
        ConvertBoundsToGrid(oConn, True)
        ConvertBoundsToGrid(oConn, False)
    End Sub

    ''' <summary>
    ''' Turns the older lower and upper bounds of each network into a row of the grid table; the
    ''' network is treated as global when the bounds table has no SYMBOL column.
    ''' </summary>
    Private Sub ConvertBoundsToGrid(ByVal oConn As CADOConnection, ByVal bLong As Boolean)
        Dim anID() As Integer = Nothing
        Dim afLoBound() As Single = Nothing
        Dim afUpBound() As Single = Nothing
        Dim abPerf() As Boolean = Nothing
        Dim asSymbol() As String = Nothing
        Dim sSQL As String
        Dim sInsert As String
        Dim sTableName As String
        Dim oDT As DataTable
        Dim oNN As New CNeuralNetwork

        sTableName = Me.msUniqueID & "_Bounds-" & CStr(IIf(bLong, "L", "S"))

        If oConn.TableExists(sTableName) Then
            oNN.Global = Not oConn.FieldExists(sTableName, "SYMBOL")

            sSQL = "SELECT * FROM [" & sTableName & "]"
            sSQL &= " ORDER BY ID ASC"
            oDT = oConn.GetDataTable(sSQL, sTableName)
            If Not oDT Is Nothing AndAlso oDT.Rows.Count <> 0 Then
                ReDim anID(oDT.Rows.Count - 1)
                ReDim Preserve abPerf(oDT.Rows.Count - 1), afLoBound(oDT.Rows.Count - 1), afUpBound(oDT.Rows.Count - 1)
                If Not oNN.Global Then
                    ReDim asSymbol(oDT.Rows.Count - 1)
                End If

                For r As Integer = 0 To oDT.Rows.Count - 1
                    anID(r) = CInt(oDT.Rows(r).Item("ID"))
                    abPerf(r) = (CInt(oDT.Rows(r).Item("Perf")) <> 0)
                    afLoBound(r) = CSng(oDT.Rows(r).Item("LoBound"))
                    afUpBound(r) = CSng(oDT.Rows(r).Item("UpBound"))
                    If Not oNN.Global Then
                        asSymbol(r) = CStr(oDT.Rows(r).Item("Symbol"))
                    End If
                Next r
                oDT.Dispose()
                oDT = Nothing

                oNN.CreateGridTable(oConn, bLong, Me.msUniqueID)

                For r As Integer = 0 To abPerf.Length - 1
                    sInsert = NumericToUS(anID(r)) & ", "
                    If Not oNN.Global Then
                        sInsert &= "'" & SQLFixup(asSymbol(r)) & "', "
                    End If
                    sInsert &= CStr(abPerf(r)) & ", "
                    ' Each grid row gets 101 values: positions 0 to 49 take the lower bound and 50
                    ' to 100 the upper bound. A row with bounds -1 and 1 stores 50 values of -1
                    ' followed by 51 values of 1.
                    For b As Integer = 0 To 100
                        If b < 50 Then
                            sInsert &= NumericToUS(afLoBound(r)) & ", "
                        Else
                            sInsert &= NumericToUS(afUpBound(r)) & ", "
                        End If
                    Next b
                    ' The trailing ", " left by the loop is removed before the values are closed.
                    sInsert = sInsert.Substring(0, sInsert.Length - 2) 'Get rid of the last comma and space
                    sSQL = "INSERT INTO [" & Me.msUniqueID & CStr(IIf(bLong, "_Grid-L", "_Grid-S"))
                    sSQL &= "] VALUES(" & sInsert & ")"
                    oConn.ExecuteNonQuery(sSQL)
                Next r
                oConn.ExecuteNonQuery("DROP TABLE [" & sTableName & "]")
            End If
        End If


    End Sub

    Private Sub ConvertFrom2007R3Ato2007R4O(ByVal oConn As CADOConnection)
        Dim sTableName As String
        sTableName = Me.msUniqueID & "_Data-L"
        If oConn.TableExists(sTableName) Then
            ' TargetDate starts equal to Date for existing samples, so every row satisfies NOT
            ' NULL.
            oConn.ExecuteNonQuery("ALTER TABLE [" & sTableName & "] ADD [TargetDate] DATE NOT NULL")
            oConn.ExecuteNonQuery("UPDATE [" & sTableName & "] SET [TargetDate] = [Date]")
        End If

        sTableName = Me.msUniqueID & "_Data-S"
        If oConn.TableExists(sTableName) Then
            oConn.ExecuteNonQuery("ALTER TABLE [" & sTableName & "] ADD [TargetDate] DATE NOT NULL")
            oConn.ExecuteNonQuery("UPDATE [" & sTableName & "] SET [TargetDate] = [Date]")
        End If
    End Sub

    Private Sub CreateNNInputsTable2006(ByVal oConn As CADOConnection)
        Dim sSQL As String

        ' Layout before the Timeframe and Dynamic columns, used only when converting older files.
        sSQL = "CREATE TABLE [" & Me.msUniqueID & "_NNInputs] ([Number]             INT NOT NULL, [Measurement]         TEXT(255) NOT NULL, [Symbol]              TEXT(255) NOT NULL, [Tolerance]           INT NOT NULL, [Signal]              INT NOT NULL, [Type]                INT NOT NULL, Primary Key ([Number]))"
        oConn.ExecuteNonQuery(sSQL)
    End Sub
#End Region

#Region " Enums "

    ''' <summary>
    ''' Stored in the INI as its integer value, and passed by SetParameters from the "Cluster
    ''' Method" entry, so the numbers must stay as they are.
    ''' </summary>
    Public Enum enuClusterMethod
        enuAverage = 0
        enuMinimum = 1
        enuMaximum = 2
    End Enum

    ''' <summary>
    ''' Values follow the order of asConvertFrom in the conversion functions and are stored as the
    ''' Type parameter, so they must keep this order.
    ''' </summary>
    Private Enum enuMAType
        enuExponential = 0
        enuSimple = 1
        enuTriangular = 2
        enuWeighted = 3
    End Enum

#End Region
End Class
