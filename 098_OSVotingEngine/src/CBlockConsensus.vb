' Scores each bar for long and short trades with a pair of fuzzy matrices (CMatrix) trained on the
' block's conditional inputs, and turns those scores into vote lines, orders and a per-bar
' indicator plot. LoadSettings builds the state from the strategy's Jet database and its ini
' section. It reads the input tables, fills mcolInputs through ApplySettings, sizes the matrices
' in InitMatrices and builds per-symbol matrices in LoadNetworksFromDB. Analyze is driven by the
' pass in TypeAnalyzeSettings: an initialize pass, collect passes that write target and input
' samples into per-block data tables (CollectData, FormatData, SaveDataToTable), a train pass that
' runs the matrix trainer and finishes with PerformFinalTasks, and analyze passes that call Score
' and keep a cache per symbol and timeframe. msUniqueID and msStrategyPath name every table, ini
' section, script root and log file, so SetBlocks switches both and restores them afterwards.
Imports System.Runtime.Serialization
Imports System.Runtime.InteropServices
Imports EldeLin
Imports OSConsensusMatrixSolver
Imports OSUtility
Imports OSVBA
Imports dao

<Serializable()> _
Partial Public Class CBlockConsensus : Inherits CStrategyBlockBase : Implements ISerializable : Implements IDisposable

    ''' <summary>
    ''' Suffixes appended to msUniqueID to name the block's input and parameter tables; several SQL
    ''' strings below spell the same suffixes out literally, so a rename has to change both places.
    ''' </summary>
    Private Const INPUTS_TABLE As String = "_Variables"
    Private Const SYSTEMPARAMS_TABLE As String = "_SystemParams"

    ''' <summary>
    ''' The Jet database file that most connections in this class open; LoadSettings sets it, and
    ''' SetBlocks points it at another strategy for a while and then restores it.
    ''' </summary>
    Private msStrategyPath As String
    ''' <summary>
    ''' Script name prefix built from the strategy file name and msUniqueID through
    ''' CIDE.ScriptNameFix. It is used to save, compile and delete this block's input and target
    ''' scripts, and it prefixes the input script name handed to UploadData.
    ''' </summary>
    Private msVBARootName As String

#Region " Runtime Data "

    'UI parameter
    Private msSelectedSymbol As String             'The currently selected symbol in the signal preview UI.
    Private mdSelectedDate As Date                 'The currently selected date in the signal preview UI.
    Private mnSelectedIndividual As Integer        'The currently selected individual, as an index into the population (not used anymore,however number from 2007 loads this value).
    ''' <summary>
    ''' 1-based VB Collection of OSUtility.TypeInput rebuilt by modAIUtils.InitInputs from the two
    ''' input tables; its Count drives the stats table numbering, the per-direction input counts and
    ''' the loops in PerformRescale and FormatData.
    ''' </summary>
    Private mcolInputs As Collection    '<OSUtility.TypeInput>

    'Stops
    Private moStops As CBlockStops
    ''' <summary>
    ''' Filled together with moStops by InitStops; GetTargetOrders receives both, plus mbTradePlan,
    ''' when it builds the trade that gives a sample its target.
    ''' </summary>
    Private moTradePlans As CBlockTradePlans
    Private mbTradePlan As Boolean                        'Use trade plan instead of stops and profit targets (otherwise backward compatability).

    'Training parameters.
    Private mdTrainDateStart As Date
    ''' <summary>
    ''' Training sample date range: InitializeDataCollection resets it to today and the empty
    ''' sentinel when no samples exist, PerformDataCollection widens it with each collected window,
    ''' and both ends go to the ini.
    ''' </summary>
    Private mdTrainDateEnd As Date
    ''' <summary>
    ''' Row counts of the _Data-L and _Data-S tables as last read by CountSamples; SaveDataToTable
    ''' numbers new rows from these, so they must be refreshed before each insert.
    ''' </summary>
    Private mnLongSamples As Integer
    Private mnShortSamples As Integer
    ''' <summary>
    ''' Timeframe captured from goGlobals at the initialize pass; PerformDataCollection ignores data
    ''' series whose periodicity or compression differ from these.
    ''' </summary>
    Private mnTrainPeriodicity As enuPeriodicity
    Private mnTrainCompression As Short
    ''' <summary>
    ''' Entry thresholds used in Score: compared with the 0..100 Short score, or with the raw
    ''' prediction when mbTargetCutoff is set.
    ''' </summary>
    Private mfLongCutOff As Single
    Private mfShortCutoff As Single
    ''' <summary>
    ''' When True, Trainable offers training and Train/TrainPerSymbol run the trainer;
    ''' PerformFinalTasks clears it and writes it back to the ini once a matrix exists.
    ''' </summary>
    Private mbRetrain As Boolean
    ''' <summary>
    ''' Selects the formula in CalculateTargetPerRecord that turns a simulated trade into the
    ''' training target.
    ''' </summary>
    Private mnTargetType As CMatrix.enuTargetType
    Private mbShowLongSettings As Boolean
    ''' <summary>
    ''' When set, AssignScore computes actual targets and appends one line per scored bar to a text
    ''' log, and the trainer is told Not mbLogScore.
    ''' </summary>
    Private mbLogScore As Boolean
    Private mfTargetParameter As Single
    Private msVBATargetLong As String
    Private msVBATargetshort As String
    ''' <summary>
    ''' True makes the cutoffs apply to the raw matrix prediction and skips the 0..100 clamp in
    ''' AssignScore; the optimizer can set it as "Filter Type".
    ''' </summary>
    Private mbTargetCutoff As Boolean

    ''' <summary>
    ''' Set by the collect-finalize pass; Trainable uses it with existing data to offer resume, and
    ''' EditSettingsEx clears it again when the data table is gone.
    ''' </summary>
    Private mbDataCollectionComplete As Boolean
    ''' <summary>
    ''' Collect mode: keeps the collect pass running even without retraining, keeps
    ''' InitializeDataCollection from deleting earlier results and blocks the resume option in
    ''' Trainable.
    ''' </summary>
    Private mbCollect As Boolean

    'System data
    Private mdtNNInputs As DataTable
    ''' <summary>
    ''' In-memory copies of the _Variables and _SystemParams tables, joined by "Number" in mdsData;
    ''' SaveSettings writes them back and InitInputs rebuilds mcolInputs from them.
    ''' </summary>
    Private mdtSystemParams As DataTable
    Private mdsData As DataSet
    ''' <summary>
    ''' Besides being the long matrix, this object carries the settings both directions share:
    ''' Global, TrainFor, LastDate, BarsPriorTo, BackTest and WarmUp are read from it even for
    ''' short-side work.
    ''' </summary>
    Private moLongMatrix As CMatrix
    Private moShortMatrix As CMatrix
    ''' <summary>
    ''' Cached copies of the result tables (matrix, grid, output grid, certainty and one stats table
    ''' per input) read from a strategy file; they are only used to carry results into serialization
    ''' or into another file through CopyMatrices.
    ''' </summary>
    Private mdtMatrixL As DataTable
    Private mdtMatrixS As DataTable
    Private mdtGridL As DataTable
    Private mdtGridS As DataTable
    Private mdtCertaintyL As DataTable
    Private mdtCertaintyS As DataTable
    Private mdtOutputGridL As DataTable
    Private mdtOutputGridS As DataTable
    ''' <summary>
    ''' Index n-1 holds the _Stats{n} table of input n; GetObjectData grows the arrays only as far
    ''' as tables are found.
    ''' </summary>
    Private madtStatsL() As DataTable
    Private madtStatsS() As DataTable

    ''' <summary>
    ''' Exit rules saved through SaveStop; whichever is Enabled decides the exit text Description
    ''' shows.
    ''' </summary>
    Private moStopNBar As CStopBase
    Private moStopNPP As CStopBase

    ''' <summary>
    ''' One CSymbolMatrix per trained symbol when matrices are not global, or a single entry with no
    ''' symbol otherwise; LoadNetworksFromDB builds it, LoadLocalMatrix searches it, and
    ''' EditSettingsEx drops it after a reset.
    ''' </summary>
    Private matMatrix() As CSymbolMatrix

    ''' <summary>
    ''' Score caches keyed "symbol;periodicity;compression"; an entry is reused only while
    ''' mcolScoreLastDate for the key equals the date of the last analyzed bar, so a new bar forces
    ''' a rescore.
    ''' </summary>
    Private mcolLongScoreValues As Dictionary(Of String, Short())
    Private mcolShortScoreValues As Dictionary(Of String, Short())
    Private mcolScoreLastDate As Dictionary(Of String, Date)

    ''' <summary>
    ''' True when the decrypted "Security" ini value equals a fixed key; it adds a second
    ''' authorization path in AnalysisAuthorized and picks the refusal message in EditSettingsEx.
    ''' </summary>
    Private mbSecurityVBX3CB As Boolean

#End Region

#Region " Serialization "

    ''' <summary>
    ''' A new block has no inputs yet (LoadSettings fills the tables and the matrices from the
    ''' strategy), empty score caches and the settings ApplySettings gives when nothing is stored.
    ''' </summary>
    Public Sub New()
        mcolLongScoreValues = New Dictionary(Of String, Short())
        mcolShortScoreValues = New Dictionary(Of String, Short())
        mcolScoreLastDate = New Dictionary(Of String, Date)

        mdtNNInputs = New DataTable
        mdtSystemParams = New DataTable
        ' An empty CIni makes every LoadData call return its default, and bInitStops False leaves
        ' the stops built with their defaults; mbDirty True marks the new block as unsaved.
        ApplySettings(New CIni, False)
        mbDirty = True
    End Sub

    ''' <summary>
    ''' Deserialization constructor: Me.New() first creates the caches and default settings, then
    ''' each value stored by GetObjectData is read back under the same key. The block stays dirty
    ''' and gets a fresh settings date, so the host will save it.
    ''' </summary>
    Protected Sub New(ByVal oData As SerializationInfo, ByVal oContext As StreamingContext)
        Me.New()

        Dim oIni As CIni

        mbDirty = True
        mdSettingsDate = Now

        'Set System data.
        mdtNNInputs = oData.GetValue("mdtNNInputs", GetType(DataTable))
        mdtSystemParams = oData.GetValue("mdtSystemParams", GetType(DataTable))
        ' mdsData is not serialized; the relation between the two input tables is rebuilt on
        ' "Number" from the restored copies.
        mdsData = CADOConnection.ConnectTables("Parameters", mdtNNInputs, "Number", mdtSystemParams, "Number")

        moLongMatrix = oData.GetValue("moLongMatrix", GetType(CMatrix))
        moShortMatrix = oData.GetValue("moShortMatrix", GetType(CMatrix))
        mdtMatrixL = oData.GetValue("mdtMatrixL", GetType(DataTable))
        mdtMatrixS = oData.GetValue("mdtMatrixS", GetType(DataTable))
        mdtGridL = oData.GetValue("mdtGridL", GetType(DataTable))
        mdtGridS = oData.GetValue("mdtGridS", GetType(DataTable))
        mdtOutputGridL = oData.GetValue("mdtOutputGridL", GetType(DataTable))
        mdtOutputGridS = oData.GetValue("mdtOutputGridS", GetType(DataTable))
        mdtCertaintyL = oData.GetValue("mdtCertaintyL", GetType(DataTable))
        mdtCertaintyS = oData.GetValue("mdtCertaintyS", GetType(DataTable))
        madtStatsL = oData.GetValue("madtStatsL", GetType(DataTable()))
        madtStatsS = oData.GetValue("madtStatsS", GetType(DataTable()))

        'Set UI settings.
        oIni = oData.GetValue("oIni", GetType(CIni))
        ' ApplySettings must come before InitMatrices because InitInputs refills mcolInputs, which
        ' InitMatrices needs to count the long and short inputs. msStrategyPath is not among the
        ' restored values, so the matrices receive whatever path this instance holds at this
        ' point.
        ApplySettings(oIni, False)
        InitMatrices(msStrategyPath, oIni)

    End Sub

    ''' <summary>
    ''' Serializes the block: the input tables and both matrix objects as they are, then the result
    ''' tables re-read from the strategy file, then an ini snapshot. The key names here must match
    ''' the deserialization constructor exactly.
    ''' </summary>
    <Security.Permissions.SecurityPermission(Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)> _
    Protected Sub GetObjectData(ByVal oData As SerializationInfo, ByVal oContext As StreamingContext) Implements ISerializable.GetObjectData
        Dim oIni As New CIni
        ' Reading the result tables here refreshes the cached fields from disk, so a serialized
        ' block carries the trained results as they are stored, not as they were when loaded.
        Dim oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msStrategyPath)
        Dim bDoLongDataMatrix As Boolean
        Dim bDoShortDataMatrix As Boolean

        oData.AddValue("mdtNNInputs", mdtNNInputs, GetType(DataTable))
        oData.AddValue("mdtSystemParams", mdtSystemParams, GetType(DataTable))

        'Save Ini settings.
        oData.AddValue("moLongMatrix", moLongMatrix, GetType(CMatrix))
        oData.AddValue("moShortMatrix", moShortMatrix, GetType(CMatrix))

        ' Pieces of the SELECT text; EditOrderStatement appends ", Symbol ASC" when the matrices
        ' are per symbol, giving for example "SELECT * FROM [id_Grid-L] ORDER BY ID ASC, Symbol
        ' ASC".
        Dim sSelect As String = "SELECT * FROM ["
        Dim sOrderEnd As String = "] ORDER BY ID ASC"
        Dim sOrderEpochEnd As String = "] ORDER BY Epoch ASC"
        Dim sOrderBinEnd As String = "] ORDER BY Bin ASC"
        Dim sTable As String
        Dim sSQLStatement As String

        'Save training Matrix.
        oConn.Open()

        ' Each existing table is re-read, and the old DataTable is disposed first so the field
        ' never keeps a stale copy beside the new one.
        sTable = msUniqueID & "_Matrix-L"
        bDoLongDataMatrix = oConn.TableExists(sTable)
        If bDoLongDataMatrix Then
            If mdtMatrixL IsNot Nothing Then mdtMatrixL.Dispose()
            sSQLStatement = sSelect & sTable & sOrderEnd & EditOrderStatement()
            mdtMatrixL = oConn.GetDataTable(sSQLStatement, sTable)
        End If
        sTable = msUniqueID & "_Matrix-S"
        bDoShortDataMatrix = oConn.TableExists(sTable)
        If bDoShortDataMatrix Then
            If mdtMatrixS IsNot Nothing Then mdtMatrixS.Dispose()
            sSQLStatement = sSelect & sTable & sOrderEnd & EditOrderStatement()
            mdtMatrixS = oConn.GetDataTable(sSQLStatement, sTable)
        End If

        'Save training results.
        sTable = msUniqueID & "_Grid-L"
        If oConn.TableExists(sTable) Then
            If mdtGridL IsNot Nothing Then mdtGridL.Dispose()
            sSQLStatement = sSelect & sTable & sOrderEnd & EditOrderStatement()
            mdtGridL = oConn.GetDataTable(sSQLStatement, sTable)
        End If
        sTable = msUniqueID & "_Grid-S"
        If oConn.TableExists(sTable) Then
            If mdtGridS IsNot Nothing Then mdtGridS.Dispose()
            sSQLStatement = sSelect & sTable & sOrderEnd & EditOrderStatement()
            mdtGridS = oConn.GetDataTable(sSQLStatement, sTable)
        End If

        sTable = msUniqueID & "_OutputGrid-L"
        If oConn.TableExists(sTable) Then
            If mdtOutputGridL IsNot Nothing Then mdtOutputGridL.Dispose()
            sSQLStatement = sSelect & sTable & sOrderEnd & EditOrderStatement()
            mdtOutputGridL = oConn.GetDataTable(sSQLStatement, sTable)
        End If
        sTable = msUniqueID & "_OutputGrid-S"
        If oConn.TableExists(sTable) Then
            If mdtOutputGridS IsNot Nothing Then mdtOutputGridS.Dispose()
            sSQLStatement = sSelect & sTable & sOrderEnd & EditOrderStatement()
            mdtOutputGridS = oConn.GetDataTable(sSQLStatement, sTable)
        End If

        ' Certainty tables are ordered by Epoch and stats tables by Bin; matrix and grid tables
        ' use ID.
        sTable = msUniqueID & "_Certainty-L"
        If oConn.TableExists(sTable) Then
            If mdtCertaintyL IsNot Nothing Then mdtCertaintyL.Dispose()
            sSQLStatement = sSelect & sTable & sOrderEpochEnd & EditOrderStatement()
            mdtCertaintyL = oConn.GetDataTable(sSQLStatement, sTable)
        End If
        sTable = msUniqueID & "_Certainty-S"
        If oConn.TableExists(sTable) Then
            If mdtCertaintyS IsNot Nothing Then mdtCertaintyS.Dispose()
            sSQLStatement = sSelect & sTable & sOrderEpochEnd & EditOrderStatement()
            mdtCertaintyS = oConn.GetDataTable(sSQLStatement, sTable)
        End If

        ' Stats tables are looked up by input number 1..Count, so element n-1 always stands for
        ' _Stats{n}; with three inputs and only _Stats1-L and _Stats3-L present, the array gets
        ' three slots and slot 1 keeps its earlier content.
        If Not mcolInputs Is Nothing Then
            Dim lCounter As Integer

            'Save training settings.
            For lCounter = 1 To mcolInputs.Count
                sTable = msUniqueID & "_Stats" & lCounter & "-L"
                If oConn.TableExists(sTable) Then
                    sSQLStatement = sSelect & sTable & sOrderBinEnd & EditOrderStatement()
                    ReDim Preserve madtStatsL(lCounter - 1)
                    If madtStatsL(lCounter - 1) IsNot Nothing Then madtStatsL(lCounter - 1).Dispose()
                    madtStatsL(lCounter - 1) = oConn.GetDataTable(sSQLStatement, sTable)
                End If
            Next
            For lCounter = 1 To mcolInputs.Count
                sTable = msUniqueID & "_Stats" & lCounter & "-S"
                If oConn.TableExists(sTable) Then
                    sSQLStatement = sSelect & sTable & sOrderBinEnd & EditOrderStatement()
                    ReDim Preserve madtStatsS(lCounter - 1)
                    If madtStatsS(lCounter - 1) IsNot Nothing Then madtStatsS(lCounter - 1).Dispose()
                    madtStatsS(lCounter - 1) = oConn.GetDataTable(sSQLStatement, sTable)
                End If
            Next
        End If
        ' Every long-side table is stored only when _Matrix-L exists at save time, even if its
        ' grid or stats tables were found; otherwise Nothing is stored. The short side follows the
        ' same rule with _Matrix-S.
        oData.AddValue("mdtMatrixL", IIf(bDoLongDataMatrix, mdtMatrixL, Nothing), GetType(DataTable))
        oData.AddValue("mdtGridL", IIf(bDoLongDataMatrix, mdtGridL, Nothing), GetType(DataTable))
        oData.AddValue("mdtOutputGridL", IIf(bDoLongDataMatrix, mdtOutputGridL, Nothing), GetType(DataTable))
        oData.AddValue("mdtCertaintyL", IIf(bDoLongDataMatrix, mdtCertaintyL, Nothing), GetType(DataTable))
        oData.AddValue("madtStatsL", IIf(bDoLongDataMatrix, madtStatsL, Nothing), GetType(DataTable()))
        oData.AddValue("mdtMatrixS", IIf(bDoShortDataMatrix, mdtMatrixS, Nothing), GetType(DataTable))
        oData.AddValue("mdtGridS", IIf(bDoShortDataMatrix, mdtGridS, Nothing), GetType(DataTable))
        oData.AddValue("mdtOutputGridS", IIf(bDoShortDataMatrix, mdtOutputGridS, Nothing), GetType(DataTable))
        oData.AddValue("mdtCertaintyS", IIf(bDoShortDataMatrix, mdtCertaintyS, Nothing), GetType(DataTable))
        oData.AddValue("madtStatsS", IIf(bDoShortDataMatrix, madtStatsS, Nothing), GetType(DataTable()))

        oConn.Close()
        oConn.Dispose()
        oConn = Nothing

        'Save UI data.
        SaveINISettings(oIni)
        ' SaveINISettings fills the empty CIni with every UI and matrix setting, so the
        ' deserialized block can rebuild all fields with ApplySettings and InitMatrices.
        oData.AddValue("oIni", oIni, GetType(CIni))

    End Sub

#End Region

#Region " Properties "

    ''' <summary>
    ''' Every member in this class uses the same pattern: the exception filter lets
    ''' FilterNativeException collect native details into sNativeInfo and decide whether the
    ''' exception is caught; a caught one is logged and the member returns whatever its result
    ''' variable held.
    ''' </summary>
    Public Overrides Function Name() As String
        Dim vRet As String
        Dim sNativeInfo As String = String.Empty

        Try
            vRet = "Consensus"
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

        Return vRet
    End Function

    Public Overrides Function Description() As String
        Dim vRet As String
        Dim sNativeInfo As String = String.Empty
        Dim sText As String
        Dim oConnection As CADOConnection
        Dim bLongMatrixExists As Boolean
        Dim bShortMatrixExists As Boolean

        Try
            ' Without a strategy path both existence flags stay False, so the first line reads
            ' "Not Trained".
            If Not (msStrategyPath Is Nothing) Then
                oConnection = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msStrategyPath)
                oConnection.Open()
                moLongMatrix.CheckMatrixExistance(oConnection, msUniqueID, bLongMatrixExists, bShortMatrixExists)
                oConnection.Close()
                oConnection.Dispose()
            End If

            ' Builds two or three lines, for example "Trained", "3 Inputs", "N-Bar" when a matrix
            ' table exists, three inputs are configured and the N-bar stop is enabled; the whole
            ' text goes through TL for translation.
            sText = IIf(bLongMatrixExists Or bShortMatrixExists, "", "Not ") & "Trained" & vbCrLf
            If (mcolInputs Is Nothing) OrElse (mcolInputs.Count = 0) Then
                sText &= "Not Configured"
            Else
                ' The exit line checks N-bar, then next pivot point, then trade plan, and falls
                ' back to "Orders" when none of them is active.
                sText &= mcolInputs.Count & " Input" & IIf(mcolInputs.Count > 1, "s", "") & vbCrLf

                'Show the stop setting.
                If moStopNBar.Enabled Then
                    sText &= "N-Bar"
                ElseIf moStopNPP.Enabled Then
                    sText &= "Next Pivot Point"
                ElseIf mbTradePlan Then
                    sText &= "Trade Plan"
                Else
                    sText &= "Orders"
                End If

            End If
            vRet = TL(sText)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

        Return vRet
    End Function

    Public Overrides Function LongDescription() As String
        Dim vRet As String
        Dim sNativeInfo As String = String.Empty

        Try
            vRet = "Generates or filter signals using consesus of measurements"
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

        Return vRet
    End Function

    Public Overrides ReadOnly Property Symbol() As String
        Get

            Dim vRet As String
            Dim sNativeInfo As String = String.Empty

            Try
                vRet = ""
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

            Return vRet
        End Get
    End Property

    ''' <summary>
    ''' Joins the distinct non-empty input symbols with "|" in input order; inputs with symbols "A",
    ''' "", "B", "A" give "A|B". asTemp remembers the symbols already added, and its Contains test
    ''' is case-sensitive.
    ''' </summary>
    Friend ReadOnly Property SymbolEx() As String
        Get
            Dim sRet As String = ""
            Dim lCounter As Integer
            Dim oInput As OSUtility.TypeInput
            Dim asTemp() As String

            If mcolInputs Is Nothing Then
                sRet = ""
            Else
                For lCounter = 1 To mcolInputs.Count
                    oInput = mcolInputs.Item(lCounter)
                    ' The first non-empty symbol starts both the list and the result, then the
                    ' Contains test below skips it because it is already in asTemp.
                    If oInput.sSymbol.Length > 0 Then
                        If sRet.Length = 0 Then
                            ReDim asTemp(0)
                            asTemp(0) = oInput.sSymbol
                            sRet = oInput.sSymbol
                        End If
                        If Not asTemp.Contains(oInput.sSymbol) Then
                            ReDim Preserve asTemp(asTemp.Length)
                            asTemp(asTemp.Length - 1) = oInput.sSymbol
                            sRet &= "|" & oInput.sSymbol
                        End If
                    End If
                Next
            End If

            Return sRet
        End Get
    End Property

    Public Overrides ReadOnly Property Timeframe() As Integer
        Get
            Dim vRet As Integer
            Dim sNativeInfo As String = String.Empty

            Try
                vRet = 0
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

            Return vRet
        End Get
    End Property

    Public Overrides ReadOnly Property AcceptsMultipleConnections() As Boolean
        Get
            Dim vRet As Boolean
            Dim sNativeInfo As String = String.Empty

            Try
                vRet = False
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

            Return vRet
        End Get
    End Property

    Public Overrides ReadOnly Property HasTracks() As Boolean
        Get
            Dim vRet As Boolean
            Dim sNativeInfo As String = String.Empty

            Try
                vRet = False
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

            Return vRet
        End Get
    End Property

    Public Overrides ReadOnly Property HasVote() As Boolean
        Get
            Dim vRet As Boolean
            Dim sNativeInfo As String = String.Empty

            Try
                vRet = True
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

            Return vRet
        End Get
    End Property

    Public Overrides ReadOnly Property HasFilters() As Boolean
        Get
            Dim vRet As Boolean
            Dim sNativeInfo As String = String.Empty

            Try
                vRet = False
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

            Return vRet
        End Get
    End Property

    Public Overrides ReadOnly Property AllowedAsLastBlock() As Boolean
        Get
            Dim vRet As Boolean
            Dim sNativeInfo As String = String.Empty

            Try
                vRet = True
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

            Return vRet
        End Get
    End Property

    ''' <summary>
    ''' Decides what training the host may offer: none unless retraining or collecting is on and
    ''' there is more than one input, full training when no long matrix object exists, resume only
    ''' when collection finished, the matrices are global, collected data exists and collect mode is
    ''' off, and full training in every other case.
    ''' </summary>
    Public Overrides ReadOnly Property Trainable() As enuAITrain
        Get
            Dim vRet As enuAITrain
            Dim sNativeInfo As String = String.Empty

            Try
                ' Count > 1 means a block with a single input never reports itself as trainable.
                If (mbRetrain Or mbCollect) And (mcolInputs.Count > 1) Then
                    If moLongMatrix Is Nothing Then
                        vRet = enuAITrain.enuAITrainFull
                        Exit Try
                    End If
                    If mbDataCollectionComplete And moLongMatrix.Global Then
                        Dim oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msStrategyPath)
                        Dim bData As Boolean

                        oConn.Open()
                        bData = moLongMatrix.CheckDataExistance(oConn, msUniqueID, Nothing, Nothing)
                        oConn.Close()
                        oConn.Dispose()

                        ' Exit Try skips the fall-through to full training, so resume is returned
                        ' only from this branch.
                        If bData And Not mbCollect Then
                            vRet = enuAITrain.enuAITrainResumeTraining
                            Exit Try
                        End If
                    End If
                    vRet = enuAITrain.enuAITrainFull
                    Exit Try
                Else
                    vRet = enuAITrain.enuAITrainNone
                End If
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

            Return vRet
        End Get
    End Property

#End Region

#Region " Serialized Methods "

    ''' <summary>
    ''' Convenience overload: with no DAO database and no ADO connection, the full overload opens
    ''' its own connection on sStrategyPath.
    ''' </summary>
    Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String)
        Dim sNativeInfo As String = String.Empty

        Try
            LoadSettings(sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, Nothing, Nothing)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the block from a strategy: path and caches, script root, ini with password, security
    ''' flag, connection, version upgrade, table creation and schema check, measurement update,
    ''' inputs, settings, matrices and per-symbol networks, then the settings date. An exception at
    ''' any step ends the load through the catch and leaves mbDirty as it was.
    ''' </summary>
    Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String, ByVal oDB As dao.Database, ByVal oADOConn As System.Data.OleDb.OleDbConnection)
        Dim oConn As CADOConnection = Nothing
        Dim oIni As CIni
        Dim sStrategyName As String
        Dim sNativeInfo As String = String.Empty

        Try
            Dim asTemp As New HashSet(Of String)(System.StringComparer.OrdinalIgnoreCase)

            ' An external connection is reused only when both the DAO database and the ADO
            ' connection are given; the path then comes from the DAO database name.
            If (oDB Is Nothing) Or (oADOConn Is Nothing) Then
                msStrategyPath = sStrategyPath
            Else
                msStrategyPath = oDB.Name
            End If
            ' Cached scores belong to the previous settings, so they are dropped on every load.
            mcolLongScoreValues = New Dictionary(Of String, Short())
            mcolShortScoreValues = New Dictionary(Of String, Short())
            mcolScoreLastDate = New Dictionary(Of String, Date)

            sStrategyName = System.IO.Path.GetFileNameWithoutExtension(msStrategyPath)

            msVBARootName = CIDE.ScriptNameFix(sStrategyName & "_" & msUniqueID & "_")

            goProcess.ProcessMajor = TL("Loading: %1: %2", System.IO.Path.GetFileNameWithoutExtension(msStrategyPath), msUniqueID)
            oIni = New CIni(msStrategyPath, msUniqueID, sStrategyPassWord, oDB)

            ' The stored "Security" value is Base64 text of encrypted data; it is decoded,
            ' decrypted and compared case-sensitively with a fixed key.
            Dim sSecurityKey As String = DecryptTripleDES(System.Convert.FromBase64String(oIni.LoadData("General", "Security", "")))
            mbSecurityVBX3CB = String.Compare(sSecurityKey, "<SECURITY_KEY>", False) = 0

            If (oDB Is Nothing) Or (oADOConn Is Nothing) Then
                oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msStrategyPath, sStrategyPassWord)
            Else
                oConn = New CADOConnection(oADOConn)
            End If
            ' A connection handed in by the caller may already be open, so it is only opened when
            ' closed.
            If oConn.State = ConnectionState.Closed Then
                oConn.Open()
            End If

            ' Upgrades run before CreateAllTables and ValidateTables, so an older file is
            ' converted before its schema is checked.
            CheckVersion(oIni, oConn)

            CreateAllTables(oConn, oIni)
            ' ValidateTables raises on any schema mismatch, which sends control to the catch and
            ' skips all remaining loading.
            ValidateTables(oConn)
            UpdateMeasurements(oConn, msUniqueID, OSUtility.enuAIType.eConditionalLearning, False)

            'Load System data.
            LoadInputs(oConn)

            'Save Ini settings.
            ApplySettings(oIni, True)
            ' Runs after LoadInputs and ApplySettings because the input counts come from
            ' mcolInputs; InitializeNetworksFromDB then reapplies the ini to both matrices and
            ' builds matMatrix.
            InitMatrices(msStrategyPath, oIni)
            InitializeNetworksFromDB(oIni)

            ' A file without a stored settings date gets the current time, and it is written back
            ' at once so later loads see a real value.
            mdSettingsDate = oIni.LoadData("General", "SettingsDate", #1/1/1970#)
            If mdSettingsDate = #1/1/1970# Then
                mdSettingsDate = Now
                oIni.SaveData("General", "SettingsDate", mdSettingsDate)
            End If

            oIni.Dispose()
            oConn.Close()
            oConn.Dispose()
            oConn = Nothing

            oIni.Dispose()
            oIni = Nothing

            ' The loaded state now matches storage, so the block is clean.
            mbDirty = False

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally
            If oConn IsNot Nothing Then oConn.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Writes the block into sPath in one of two modes. With bReSave the target can be a different
    ''' file: tables are created, a version string is written, input rows and cached matrix results
    ''' are copied in and the ini is written. Without it the block's own input tables are emptied
    ''' and refilled from memory, the ini is written and the settings are re-applied.
    ''' </summary>
    Public Overrides Sub SaveSettings(ByVal sPath As String, ByVal bReSave As Boolean)
        Dim oIni As CIni
        Dim oConn As CADOConnection
        Dim sSQLStatement As String
        Dim dtTemp As DataTable
        Dim bLongMatrixExists As Boolean
        Dim bShortMatrixExists As Boolean
        Dim sNativeInfo As String = String.Empty

        Try
            oIni = New CIni(sPath, msUniqueID)
            oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sPath)

            goProcess.ProcessMajor = TL("Saving: %1: %2", System.IO.Path.GetFileNameWithoutExtension(sPath), msUniqueID)
            ' The settings date only moves when something changed since the last load or save.
            If mbDirty Then
                mdSettingsDate = Now
            End If

            If bReSave Then

                oConn.Open()
                CreateAllTables(oConn, oIni)
                oIni.SaveData("General", "StrategyVersion", "2006 R1")
                oConn.Close()

                ' A copy of the in-memory table is passed to Update together with this SELECT,
                ' which names the target table and its ordering.
                sSQLStatement = "SELECT * FROM [" & msUniqueID & "_Variables] ORDER BY Number ASC"
                dtTemp = CADOConnection.CopyAdd(mdtNNInputs)
                oConn.Update(dtTemp, sSQLStatement)
                dtTemp.Dispose()
                dtTemp = Nothing

                sSQLStatement = "SELECT * FROM [" & msUniqueID & "_SystemParams] ORDER BY Number ASC, Parameter ASC"
                dtTemp = CADOConnection.CopyAdd(mdtSystemParams)
                oConn.Update(dtTemp, sSQLStatement)
                dtTemp.Dispose()
                dtTemp = Nothing

                ' Results are read from the current strategy only when nothing is cached yet; the
                ' two certainty tables being Nothing serves as that test. The existence check runs
                ' on the long matrix and covers both directions.
                If (Not msStrategyPath Is Nothing) AndAlso (msStrategyPath.Length > 0) AndAlso (mdtCertaintyL Is Nothing) AndAlso (mdtCertaintyS Is Nothing) Then
                    oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msStrategyPath)
                    oConn.Open()
                    moLongMatrix.CheckMatrixExistance(oConn, msUniqueID, bLongMatrixExists, bShortMatrixExists)
                    If bLongMatrixExists Then
                        moLongMatrix.LoadDataTables(oConn, True, msUniqueID, mdtMatrixL, mdtGridL, mdtOutputGridL, mdtCertaintyL, madtStatsL)
                    End If
                    If bShortMatrixExists Then
                        moShortMatrix.LoadDataTables(oConn, False, msUniqueID, mdtMatrixS, mdtGridS, mdtOutputGridS, mdtCertaintyS, madtStatsS)
                    End If
                    oConn.Close()
                    oConn.Dispose()
                End If

                ' Both matrices are pointed at the target file before CopyMatrices creates their
                ' tables there.
                moLongMatrix.Path = sPath
                moShortMatrix.Path = sPath
                oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sPath)
                CopyMatrices(oConn)
                oConn.Dispose()

                SaveINISettings(oIni)

            Else

                ' Deleting every row first means inputs removed in the editor leave no rows behind
                ' when the memory copy is written back.
                sSQLStatement = "DELETE * FROM [" & msUniqueID & "_Variables]"
                oConn.Open()
                oConn.ExecuteNonQuery(sSQLStatement)
                oConn.Close()

                sSQLStatement = "SELECT * FROM [" & msUniqueID & "_Variables] ORDER BY Number ASC"
                dtTemp = CADOConnection.CopyAdd(mdtNNInputs)
                oConn.Update(dtTemp, sSQLStatement)
                dtTemp.Dispose()
                dtTemp = Nothing

                sSQLStatement = "DELETE * FROM [" & msUniqueID & "_SystemParams]"
                oConn.Open()
                oConn.ExecuteNonQuery(sSQLStatement)
                oConn.Close()

                sSQLStatement = "SELECT * FROM [" & msUniqueID & "_SystemParams] ORDER BY Number ASC, Parameter ASC"
                dtTemp = CADOConnection.CopyAdd(mdtSystemParams)
                oConn.Update(dtTemp, sSQLStatement)
                dtTemp.Dispose()
                dtTemp = Nothing

                SaveINISettings(oIni)
                ' Re-applying the ini just written rebuilds mcolInputs and the stops from the
                ' saved tables and settings.
                ApplySettings(oIni, True)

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

    Public Overrides Function EditSettings(ByVal sProfileName As String, ByVal sStrategyPath As String, ByVal delAddBlock As CStrategyBlockBase.DelegateAddStrategyMakerBlock) As Boolean
        Dim bRet As Boolean
        Dim sNativeInfo As String = String.Empty

        Try
            ' Delegates to EditSettingsEx without parameter or block delegates, so no optimizer
            ' parameters are offered.
            bRet = EditSettingsEx(sProfileName, sStrategyPath, Nothing, Nothing)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

        Return bRet
    End Function

    ''' <summary>
    ''' Opens the editor form for this block: checks authorization, snapshots the ini, sizes the
    ''' matrices, shows the dialog, resets matrices if the form asks, takes the new values and works
    ''' out the dirty flag on OK, then recompiles the block's scripts whatever the dialog result.
    ''' Returns True only when the user pressed OK.
    ''' </summary>
    Public Overrides Function EditSettingsEx(ByVal sProfileName As String, ByVal sPath As String, ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter, ByVal delAddBlock As CStrategyBlockBase.DelegateAddStrategyMakerBlock) As Boolean
        Dim bRet As Boolean
        Dim bOK As Boolean

        Dim oFrm As frmBlockConsensus
        Dim oIni As CIni
        Dim oCurrentIni As CIni
        Dim asTemp As HashSet(Of String)
        Dim delShowParams As CStrategyBlockBase.DelegateAddStrategyFinderParameter
        Dim sStrategyName As String
        Dim sNativeInfo As String = String.Empty

        Try
            oFrm = New frmBlockConsensus
            oIni = New CIni
            oCurrentIni = New CIni
            asTemp = New HashSet(Of String)(System.StringComparer.OrdinalIgnoreCase)

            ' Any one of the three authorizations allows editing; without them the message shown
            ' depends on the security flag read in LoadSettings.
            If Not (goSecurity.AuthorizedARM4Stocks Or goSecurity.AuthorizedARM4Futures Or goSecurity.AuthorizedARM4Funds) Then
                If mbSecurityVBX3CB Then
                    MsgBox(TL("You must be a Premier Club member to edit AI components. To find out more about joining the club call 1-800-555-0100."), MsgBoxStyle.Exclamation, TL("Not Authorized"))
                    Return False
                Else
                    MsgBox(TL("You're not authorized to use the Consensus block."), MsgBoxStyle.Exclamation, TL("Not Authorized"))
                    Return False
                End If
            End If

            mdelAddParam = delAddParam

            oFrm.BlockReadOnly = BlockReadOnly

            'Save the current INI data to test for dirty later.
            SaveINISettings(oIni)

            ' The snapshot above is taken before the dialog can change anything, so comparing it
            ' with a second snapshot after OK shows whether any setting held only in fields has
            ' changed.
            InitMatrices(sPath, oIni)

            sStrategyName = System.IO.Path.GetFileNameWithoutExtension(sPath)


            ' Parameter display is wired only when the caller supplied a parameter delegate;
            ' otherwise delShowParams stays Nothing.
            If mdelAddParam IsNot Nothing Then
                delShowParams = New DelegateAddStrategyFinderParameter(AddressOf MyBase.AddStrategyFinderParameters)
            End If

            'INITIALIZE FORM.
            oFrm.Initialize(sPath, msUniqueID, mcolInputs, moStopNBar, moStopNPP, mnTargetType, mbRetrain, mfLongCutOff, mfShortCutoff, moLongMatrix, moShortMatrix, msVBARootName, msSelectedSymbol, mbLogScore, mfTargetParameter, msVBATargetLong, msVBATargetshort, mbTargetCutoff, goSecurity.AuthorizedDalrizaInternal, mbCollect, delShowParams)

            'SHOW FORM.
            bOK = (oFrm.ShowDialog = Windows.Forms.DialogResult.OK)
            ' This runs even when the dialog is cancelled; both matrices are reset when either
            ' direction is flagged, and clearing matMatrix makes LoadLocalMatrix return Nothing
            ' for per-symbol matrices until they are loaded again.
            If oFrm.ResetLong Or oFrm.ResetShort Then
                'Reset the trained Neural Network for the direction that has been modified.
                moLongMatrix.ResetMatrix()
                moShortMatrix.ResetMatrix()
                matMatrix = Nothing
            End If

            If bOK Then
                'GET UPDATED RESULTS FROM THE FORM.
                oFrm.GetValues(mcolInputs, moStopNBar, moStopNPP, mnTargetType, mbRetrain, mfLongCutOff, mfShortCutoff, moLongMatrix, moShortMatrix, msSelectedSymbol, msVBATargetLong, msVBATargetshort, mbTargetCutoff, mbCollect)
                ' Rewrites the two input tables from the edited collection so they agree with
                ' mcolInputs before the change checks below.
                UpdateAIDataTables(mcolInputs, OSUtility.enuAIType.eConditionalLearning, False, mdtNNInputs, mdtSystemParams)

                ' Dirty is decided in order: ini snapshot difference, then pending changes in
                ' either input table, then in the dataset; each test runs only while no earlier
                ' one has found a change.
                If Not mbDirty Then
                    SaveINISettings(oCurrentIni)
                    mbDirty = (oIni.CompareTo(oCurrentIni) <> 0)
                End If
                If Not mbDirty Then mbDirty = (mdtNNInputs.GetChanges() IsNot Nothing)
                If Not mbDirty Then mbDirty = (mdtSystemParams.GetChanges() IsNot Nothing)
                If Not mbDirty Then mbDirty = (mdsData.GetChanges() IsNot Nothing)
            End If

            ' If the collected data is no longer in the file, the completion flag is dropped so
            ' Trainable stops offering resume.
            If mbDataCollectionComplete Then
                Dim oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sPath)

                oConn.Open()
                If Not moLongMatrix.CheckDataExistance(oConn, msUniqueID, Nothing, Nothing) Then
                    mbDataCollectionComplete = False
                End If
                oConn.Close()
                oConn.Dispose()
            End If

            ' Scripts are saved and compiled under the strategy name taken from sPath, so any
            ' input edits take effect even when the dialog was cancelled.
            Compile(sStrategyName, True)

            oIni.Dispose()
            oIni = Nothing
            oCurrentIni.Dispose()
            oCurrentIni = Nothing
            oFrm.Dispose()

            bRet = bOK

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

        Return bRet
    End Function

    ''' <summary>
    ''' Removes everything the block owns in sPath: its input and parameter tables, a table named
    ''' exactly msUniqueID, all matrix results through CMatrix.DeleteResults, and every script with
    ''' the block's root name.
    ''' </summary>
    Public Overrides Sub DeleteSettings(ByVal sPath As String)
        Dim oConn As CADOConnection = Nothing
        Dim sNativeInfo As String = String.Empty

        Try

            oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sPath)

            oConn.Open()

            ' Each DROP runs only if the table exists, so deleting twice or deleting a
            ' half-created block does not fail on missing tables.
            If oConn.TableExists(msUniqueID & INPUTS_TABLE) Then
                oConn.ExecuteNonQuery("DROP TABLE [" & msUniqueID & "_Variables]")
            End If
            If oConn.TableExists(msUniqueID & SYSTEMPARAMS_TABLE) Then
                oConn.ExecuteNonQuery("DROP TABLE [" & msUniqueID & "_SystemParams]")
            End If
            If oConn.TableExists(msUniqueID) Then
                oConn.ExecuteNonQuery("DROP TABLE [" & msUniqueID & "]")
            End If

            oConn.Close()
            oConn.Dispose()
            oConn = Nothing

            CMatrix.DeleteResults(sPath, msUniqueID, False)

            Dim sStrategyName As String = System.IO.Path.GetFileNameWithoutExtension(sPath)

            ' The root name is rebuilt from sPath so the scripts removed belong to that file;
            ' passing Nothing as the keep-list removes all of them.
            msVBARootName = CIDE.ScriptNameFix(sStrategyName & "_" & msUniqueID & "_")

            CStrategyManager.DeleteScriptsOfThisBlock(sStrategyName, msVBARootName, Nothing)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally
            If oConn IsNot Nothing Then oConn.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' SaveInputScripts writes the input and target scripts and records each name it wrote in
    ''' asTemp; DeleteScriptsOfThisBlock then removes this root's scripts that are not in that set,
    ''' so scripts of deleted inputs go away. The order matters: deleting first would find an empty
    ''' keep-set.
    ''' </summary>
    Public Function SaveScripts(ByVal sStrategyName As String) As Boolean
        Dim bRet As Boolean
        Dim sNativeInfo As String = String.Empty

        Try
            Dim asTemp As New HashSet(Of String)(System.StringComparer.OrdinalIgnoreCase)

            modAIUtils.SaveInputScripts(mdtNNInputs, msVBATargetLong, msVBATargetshort, msVBARootName, msVBARootName & "Input", sStrategyName, OSUtility.enuAIType.eConditionalLearning, True, False, asTemp)
            CStrategyManager.DeleteScriptsOfThisBlock(sStrategyName, msVBARootName, asTemp)

            bRet = True

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

        Return bRet
    End Function

    Public Function Compile(ByVal sStrategyName As String, ByVal bSaveScripts As Boolean) As Boolean
        Dim bRet As Boolean
        Dim sNativeInfo As String = String.Empty

        Try

            If bSaveScripts Then
                SaveScripts(sStrategyName)
            End If

            ' Compiles every input script of the strategy; the result is False when that compile
            ' reports failure.
            If modAIUtils.CompileInputScripts(sStrategyName, True) Then
                bRet = True
            Else
                bRet = False
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

        Return bRet
    End Function

    ''' <summary>
    ''' Builds mcolTimeframes, sorted with CPeriod as the comparer, from the first nNumPCs entries
    ''' of the two parallel arrays; UploadData later receives this list. A period appearing twice
    ''' makes SortedList.Add throw, which ends up in the catch.
    ''' </summary>
    Public Overrides Sub SetTimeFrames(ByVal nNumPCs As Short, ByRef anPeriodicity() As enuPeriodicity, ByRef anCompression() As Short)
        Dim oTimeframe As CPeriod
        Dim nCounter As Integer
        Dim sNativeInfo As String = String.Empty

        Try

            mcolTimeframes = New SortedList(New CPeriod, nNumPCs)
            For nCounter = 0 To nNumPCs - 1
                oTimeframe = New CPeriod(CType(anPeriodicity.GetValue(nCounter), enuPeriodicity), CType(anCompression.GetValue(nCounter), Int16))
                mcolTimeframes.Add(oTimeframe, oTimeframe)
            Next

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

    ''' <summary>
    ''' Declares the three names the optimizer may change; SetParameters reads the same keys.
    ''' </summary>
    Public Overrides Sub GetParameterList(ByVal colList As SortedList)
        Dim sNativeInfo As String = String.Empty

        Try

            colList.Add("Long Cutoff", enuFieldType.enuFieldTypeString)
            colList.Add("Short Cutoff", enuFieldType.enuFieldTypeString)
            colList.Add("Filter Type", enuFieldType.enuFieldTypeLong)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Only keys present in colList change a field; the values are converted implicitly from the
    ''' list's Object items, and any call moves the settings date.
    ''' </summary>
    Public Overrides Sub SetParameters(ByVal colList As SortedList, ByVal bResetTraining As Boolean)
        Dim sNativeInfo As String = String.Empty

        Try
            If colList.Contains("Long Cutoff") Then
                mfLongCutOff = colList.Item("Long Cutoff")
            End If

            If colList.Contains("Short Cutoff") Then
                mfShortCutoff = colList.Item("Short Cutoff")
            End If

            If colList.Contains("Filter Type") Then
                ' "Filter Type" sets mbTargetCutoff, which switches the cutoffs between raw
                ' prediction and clamped score.
                mbTargetCutoff = colList.Item("Filter Type")
            End If

            mdSettingsDate = Now

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try


    End Sub

    ''' <summary>
    ''' Loads another block's inputs, settings and matrices into this instance by switching
    ''' msUniqueID and msStrategyPath to it, then switches them back. With bSaveSettings the loaded
    ''' data is also written over this block's own storage in the base strategy. The Finally
    ''' restores both identity fields even when a step fails.
    ''' </summary>
    Public Overrides Sub SetBlocks(ByVal sBaseStrategy As String, ByVal asBaseUniqueID() As String, ByVal asStrategy() As String, ByVal asUniqueID() As String, ByVal nIndex As Integer, ByVal bSaveSettings As Boolean)
        Dim sStrategy As String
        Dim sUniqueID As String
        Dim sPath As String
        Dim sSavedUniqueID As String = msUniqueID
        Dim sSavedStrategyPath As String = msStrategyPath
        Dim oConnection As CADOConnection
        Dim oIni As CIni
        Dim bLongMatrixExists As Boolean
        Dim bShortMatrixExists As Boolean
        Dim sNativeInfo As String = String.Empty

        Try
            Dim asTemp As New HashSet(Of String)(System.StringComparer.OrdinalIgnoreCase)

            'Get the data with the respective block.
            If asStrategy Is Nothing Then
                ' When asStrategy is Nothing the source block lives in the base strategy itself,
                ' and nIndex selects from asBaseUniqueID; otherwise nIndex selects the strategy
                ' and ID from the parallel arrays.
                sStrategy = sBaseStrategy
                sUniqueID = asBaseUniqueID(nIndex)
            Else
                sStrategy = asStrategy(nIndex)
                sUniqueID = asUniqueID(nIndex)
            End If
            ' Strategy files are found by name under the user application folder's Strategies
            ' subfolder with the .ots extension.
            sPath = UserAppPath() & "\Strategies\" & sStrategy & ".ots"

            sSavedUniqueID = msUniqueID
            sSavedStrategyPath = msStrategyPath
            msUniqueID = sUniqueID
            msStrategyPath = sPath
            oConnection = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sPath, "")

            oConnection.Open()

            'Load System data.
            LoadInputs(oConnection)
            oConnection.Close()
            oConnection.Dispose()

            'Save Ini settings.
            oIni = New CIni(sPath, msUniqueID, "", Nothing)
            ' Same loading order as LoadSettings: inputs, then settings, then matrices, then
            ' per-symbol networks; the source block's stops are not re-initialized here
            ' (bInitStops False).
            ApplySettings(oIni, False)
            InitMatrices(sPath, oIni)
            InitializeNetworksFromDB(oIni)
            oIni.Dispose()

            ' Scripts are regenerated and compiled under the base strategy name with the root name
            ' this instance already holds.
            Compile(sBaseStrategy, True)

            ' The source block's result tables are read into the cached fields here, because the
            ' re-save path of SaveSettings copies only cached tables into the target file.
            If bSaveSettings Then
                oConnection = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msStrategyPath)
                oConnection.Open()
                moLongMatrix.CheckMatrixExistance(oConnection, msUniqueID, bLongMatrixExists, bShortMatrixExists)
                If bLongMatrixExists Then
                    moLongMatrix.LoadDataTables(oConnection, True, msUniqueID, mdtMatrixL, mdtGridL, mdtOutputGridL, mdtCertaintyL, madtStatsL)
                End If
                If bShortMatrixExists Then
                    moShortMatrix.LoadDataTables(oConnection, False, msUniqueID, mdtMatrixS, mdtGridS, mdtOutputGridS, mdtCertaintyS, madtStatsS)
                End If
                oConnection.Close()
                oConnection.Dispose()
            End If

            ' Identity goes back to this block before the save, so SaveSettings writes tables
            ' named after this block's own ID.
            msUniqueID = sSavedUniqueID
            msStrategyPath = sSavedStrategyPath

            'Update the base block.
            If bSaveSettings Then
                ' Deleting first clears old tables, results and scripts, then the re-save
                ' recreates the tables and fills them with the data loaded from the source block.
                sPath = UserAppPath() & "\Strategies\" & sBaseStrategy & ".ots"
                DeleteSettings(sPath)
                SaveSettings(sPath, True)
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally
            msUniqueID = sSavedUniqueID
            msStrategyPath = sSavedStrategyPath
        End Try

    End Sub

    ''' <summary>
    ''' Draws the long score in green and the short score in red for measurement plots. Inputs are
    ''' uploaded for the requested bars, each direction allowed by TrainFor is scored with
    ''' AssignScore, and each score line is plotted with a constant minimum and maximum band.
    ''' </summary>
    Public Overrides Sub Plot(ByVal sUniqueID As String, ByVal sName As String, ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, _
                              ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal oSymbol As INSSymbol, ByVal oResult As CVotingResultBase, _
                              ByVal oSignals As CVotingSignalsBase, ByVal oPlot As CSystemPlotExBase, ByVal oDisplaySettings As INSDisplaySettings, _
                              ByRef tSettings As TypeAnalyzeSettings)

        Dim aanResultSig() As Integer
        Dim aanResultRec() As Integer
        Dim afInputs(,) As Single
        Dim abInputs(,) As Boolean
        Dim anScoreLong() As Short
        Dim anScoreShort() As Short
        Dim afPredictionLong() As Single
        Dim afPredictionShort() As Single
        Dim sNativeInfo As String = String.Empty

        Try
            ' Only measurement plots are served; any other plot type returns without drawing.
            If oPlot.PlotType <> enuPlotType.enuPlotTypeMeasurement Then Exit Sub

            ' Arrays run from record 0, so an index is the absolute record number and bars before
            ' nStartRec stay 0.
            ReDim anScoreLong(0 To nStartRec + nNumRec - 1)
            ReDim anScoreShort(0 To nStartRec + nNumRec - 1)

            ReDim afPredictionLong(0 To nStartRec + nNumRec - 1)
            ReDim afPredictionShort(0 To nStartRec + nNumRec - 1)

            ' TrainFor on the long matrix decides both sides: anything but "short" enables long,
            ' anything but "long" enables short, so a value that is neither enables both.
            Dim bLongMatrixExists As Boolean = (moLongMatrix.TrainFor <> CMatrix.enuTrainFor.enuTrainForShort)
            Dim bShortMatrixExists As Boolean = (moLongMatrix.TrainFor <> CMatrix.enuTrainFor.enuTrainForLong)

            UploadData(mcolInputs, msStrategyPath, oDP, nStartRec, nNumRec, msVBARootName & "Input", afInputs, abInputs, enuAIType.eConditionalLearning, False, mcolTimeframes)

#Region " Analyze "
            If bLongMatrixExists Then
                Dim lCounter As Integer

                If Not afInputs Is Nothing Then
                    AssignScore(True, oDP, nStartRec, nNumRec, aanResultSig, aanResultRec, anScoreLong, afPredictionLong, afInputs, abInputs, oSymbol, Nothing, Nothing)

                    Dim afMin() As Single
                    Dim afMax() As Single
                    Dim afSinglePlotScore() As Single
                    Dim fMinVal As Single
                    Dim fMaxVal As Single

                    ReDim afSinglePlotScore(0 To nStartRec + nNumRec - 1)
                    ReDim afMin(0 To nStartRec + nNumRec - 1)
                    ReDim afMax(0 To nStartRec + nNumRec - 1)

                    ' Starting at 100 and 0 lets any score in 0..100 replace them; the loop runs
                    ' from record 0, so when nStartRec > 0 the untouched leading zeros pull the
                    ' minimum to 0.
                    fMinVal = 100.0#
                    fMaxVal = 0.0#

                    For lCounter = 0 To nStartRec + nNumRec - 1
                        afSinglePlotScore(lCounter) = anScoreLong(lCounter)
                        fMinVal = Math.Min(fMinVal, anScoreLong(lCounter))
                        fMaxVal = Math.Max(fMaxVal, anScoreLong(lCounter))
                    Next
                    ' The band is flat: scores 20, 55 and 40 give 20 and 55 on every bar.
                    For lCounter = 0 To nStartRec + nNumRec - 1
                        afMin(lCounter) = fMinVal
                        afMax(lCounter) = fMaxVal
                    Next

                    'Plot Score.
                    oPlot.PlotFullIndicator(nStartRec, nStartRec + nNumRec - 1, afSinglePlotScore, Drawing.ColorTranslator.ToOle(Drawing.Color.Green), enuLineStyle.enuLineStyleSolid, 1, afMin, afMax)
                End If

            End If

            If bShortMatrixExists Then
                Dim lCounter As Integer

                If Not afInputs Is Nothing Then
                    AssignScore(False, oDP, nStartRec, nNumRec, aanResultSig, aanResultRec, anScoreShort, afPredictionShort, afInputs, abInputs, oSymbol, Nothing, Nothing)

                    Dim afMin() As Single
                    Dim afMax() As Single
                    Dim afSinglePlotScore() As Single
                    Dim fMinVal As Single
                    Dim fMaxVal As Single

                    ReDim afSinglePlotScore(0 To nStartRec + nNumRec - 1)
                    ReDim afMin(0 To nStartRec + nNumRec - 1)
                    ReDim afMax(0 To nStartRec + nNumRec - 1)

                    fMinVal = 100.0#
                    fMaxVal = 0.0#

                    For lCounter = 0 To nStartRec + nNumRec - 1
                        afSinglePlotScore(lCounter) = anScoreShort(lCounter)
                        fMinVal = Math.Min(fMinVal, anScoreShort(lCounter))
                        fMaxVal = Math.Max(fMaxVal, anScoreShort(lCounter))
                    Next
                    For lCounter = 0 To nStartRec + nNumRec - 1
                        afMin(lCounter) = fMinVal
                        afMax(lCounter) = fMaxVal
                    Next

                    'Plot Score.
                    oPlot.PlotFullIndicator(nStartRec, nStartRec + nNumRec - 1, afSinglePlotScore, Drawing.ColorTranslator.ToOle(Drawing.Color.Red), enuLineStyle.enuLineStyleSolid, 1, afMin, afMax)
                End If

            End If
#End Region

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

    Public Overrides Sub ClickVote(ByVal nButton As Short, ByVal nShift As Short, ByVal sStrategyID As String, ByVal sBlockID As String, ByVal oDP As CNSDPBase, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As INSSymbol, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lRec As Integer, ByVal sStrategyPath As String)
        Dim sNativeInfo As String = String.Empty

        Try

            ' A plain left click opens the assistant and a Shift left click opens the vote probe
            ' for the clicked record; other buttons do nothing.
            If (nButton = 1) And (nShift = 0) Then
                DoAssistant(oDP, oResult)
            ElseIf (nButton = 1) And (nShift = 1) Then
                DoVoteProbe(oDP, oSignals, lRec, oSymbol, oResult)
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Sub ClickTrack(ByVal nButton As Short, ByVal nShift As Short, ByVal sUniqueID As String, ByVal oDP As CNSDPBase, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tSettings As TypeAnalyzeSettings, ByVal sName As String, ByVal nType As enuTrackType)
        Dim sNativeInfo As String = String.Empty

        Try

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Dispatches on the pass in tSettings.nPass: initialize, per-symbol training, data collection,
    ''' finalize, training, or analysis. Analysis returns scores through anScoreLong and
    ''' anScoreShort, from the cache when it is still valid.
    ''' </summary>
    Public Overrides Sub Analyze(ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal bOptimize As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As INSSymbol, ByVal oResult As CVotingResultBase, ByRef oSignals As CVotingSignalsBase, ByRef anScoreLong() As Short, ByRef anScoreShort() As Short)
        ' Static keeps the start time from the initialize pass until the finalize pass logs the
        ' collection time.
        Static mdBenchmark As Date
        Dim sNativeInfo As String = String.Empty
        Dim nNeuralNetworkPass As enuNeuralNetworkPass
        Dim sKey As String
        Dim bCached As Boolean

        Try
            ' And binds tighter than AndAlso here: with collection off, retraining off and a
            ' collect pass, the pass is treated as plain analysis.
            nNeuralNetworkPass = tSettings.nPass
            If Not mbCollect AndAlso Not mbRetrain And nNeuralNetworkPass = enuNeuralNetworkPass.enuCollectData Then
                nNeuralNetworkPass = enuNeuralNetworkPass.enuAnalyze
            End If
            ' With no inputs nothing runs, and with both collect and retrain off only the analysis
            ' pass is allowed through.
            If mcolInputs.Count < 1 Or ((Not mbCollect And Not mbRetrain) And nNeuralNetworkPass <> enuNeuralNetworkPass.enuAnalyze) Then
                Exit Sub
            End If

            Select Case nNeuralNetworkPass

                Case enuNeuralNetworkPass.enuCollectDataInitialize
                    InitializeDataCollection()
                    mdBenchmark = Now

                Case enuNeuralNetworkPass.enuTrainPerSymbol
                    TrainPerSymbol(oSymbol)

                Case enuNeuralNetworkPass.enuCollectData
                    PerformDataCollection(oDP, lStartRec, lNumRec, tSettings, oSymbol, oResult, oSignals)

                Case enuNeuralNetworkPass.enuCollectDataFinalize
                    ' Marks the collected data complete so Trainable can offer resume, then logs
                    ' the elapsed seconds since initialization.
                    mbDataCollectionComplete = True
                    modOTError.Log(TL("Data collection complete: %1 sec.", (Now.Subtract(mdBenchmark)).TotalSeconds))

                Case enuNeuralNetworkPass.enuTrain
                    Train()

                Case enuNeuralNetworkPass.enuAnalyze
                    'Probe run time data.
                    If (oSignals Is Nothing) Then
                        ' The cache is used only when there are no upstream signals; the key joins
                        ' symbol, periodicity and compression.
                        sKey = oDP.Symbol & ";" & nPeriodicity & ";" & nCompression.ToString
                        ' A hit needs all three entries and the stored last date equal to the date
                        ' of bar lNumRec - 1, so one new bar forces a fresh score.
                        bCached = (mcolLongScoreValues.ContainsKey(sKey) AndAlso mcolShortScoreValues.ContainsKey(sKey) AndAlso mcolScoreLastDate.ContainsKey(sKey) AndAlso (mcolScoreLastDate(sKey) = oDP.Date(lNumRec - 1)))
                        If bCached Then
                            anScoreLong = mcolLongScoreValues(sKey)
                            anScoreShort = mcolShortScoreValues(sKey)
                        End If
                    End If
                    ' When oSignals is given the scores are always recomputed and sKey is never
                    ' built, which is why the cache update below is behind the same test.
                    If Not bCached Then
                        Score(oDP, lStartRec, lNumRec, tSettings, oSignals, nPeriodicity, oSymbol, Nothing, Nothing, Nothing, Nothing, anScoreLong, anScoreShort)

                        ' Existing entries are removed before adding, since Dictionary.Add throws
                        ' on a duplicate key.
                        If (oSignals Is Nothing) Then
                            If mcolLongScoreValues.ContainsKey(sKey) Then
                                mcolLongScoreValues.Remove(sKey)
                            End If
                            mcolLongScoreValues.Add(sKey, anScoreLong)

                            If mcolShortScoreValues.ContainsKey(sKey) Then
                                mcolShortScoreValues.Remove(sKey)
                            End If
                            mcolShortScoreValues.Add(sKey, anScoreShort)
                            If mcolScoreLastDate.ContainsKey(sKey) Then
                                mcolScoreLastDate.Remove(sKey)
                            End If
                            mcolScoreLastDate.Add(sKey, oDP.Date(lNumRec - 1))
                        End If
                    End If
            End Select


        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides ReadOnly Property VBAScriptNotifyName() As String
        Get
            Dim sRet As String
            Dim sNativeInfo As String = String.Empty

            Try
                sRet = Name()
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

            Return sRet
        End Get
    End Property

    Public Overrides ReadOnly Property VBAScriptNotifyPriority() As enumNotifyPriority
        Get
            Dim vRet As enumNotifyPriority
            Dim sNativeInfo As String = String.Empty

            Try
                vRet = enumNotifyPriority.enuLowest
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

            Return vRet
        End Get
    End Property

    Public Overrides Sub VBAScriptDeleted(ByVal nType As enumVBAScriptType, ByVal sProgID As String)
        Dim sNativeInfo As String = String.Empty

        Try

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Sub VBAScriptChanged(ByRef anType() As enumVBAScriptType, ByRef asProgID() As String)
        Dim sNativeInfo As String = String.Empty

        Try

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Sub VBAScriptChangedFinalCall()
        Dim sNativeInfo As String = String.Empty

        Try

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

#End Region

#Region " Serialization "

    ''' <summary>
    ''' Releases the two input tables and their dataset; the matrices and cached result tables are
    ''' left alone.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dim sNativeInfo As String = String.Empty

        Try
            If Not (mdtNNInputs Is Nothing) Then
                mdtNNInputs.Dispose()
            End If
            If Not (mdtSystemParams Is Nothing) Then
                mdtSystemParams.Dispose()
            End If
            If Not (mdsData Is Nothing) Then
                mdsData.Dispose()
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Reads block settings from the ini with defaults: stops, inputs, cutoffs, target type,
    ''' training dates, view options and collection flags. An empty CIni therefore gives a fully
    ''' default block.
    ''' </summary>
    Private Sub ApplySettings(ByVal oIni As CIni, ByVal bInitStops As Boolean)
        Dim fFifyCutoff As Single

        'Setup the inputs.
        InitStops(oIni, msStrategyPath, moTradePlans, moStops, moStopNBar, moStopNPP, mbTradePlan, bInitStops)
        ' Rebuilds mcolInputs from the two input tables, so those tables must be loaded before
        ' this call.
        modAIUtils.InitInputs(mdtNNInputs, mdtSystemParams, OSUtility.enuAIType.eConditionalLearning, False, mcolInputs)

        ' The older single "ScoreCutoff" value becomes the default for both cutoffs: a stored
        ' ScoreCutoff of 50 with no LongCutoff or ShortCutoff gives 50 for each, and with nothing
        ' stored both are 0.
        fFifyCutoff = CType(oIni.LoadData("ScoreCutoff", "Value", 0.0#), Single)
        mfLongCutOff = oIni.LoadData("LongCutoff", "Value", fFifyCutoff)
        mfShortCutoff = oIni.LoadData("ShortCutoff", "Value", fFifyCutoff)
        mbTargetCutoff = oIni.LoadData("TargetCutoff", "Value", False)
        mbRetrain = oIni.LoadData("Train", "Value", True)
        mnTargetType = oIni.LoadData("TargetType", "Value", CMatrix.enuTargetType.enuTargetTypeProfitPerTrade)

        ' Start defaults to today and end to an early sentinel, so the first collected window
        ' moves the start back and the end forward.
        mdTrainDateStart = oIni.LoadData("Samples", "StartDate", Today())
        mdTrainDateEnd = oIni.LoadData("Samples", "EndDate", #1/1/1970#)

        mbShowLongSettings = oIni.LoadData("Settings", "ShowLong", True)
        mfTargetParameter = oIni.LoadData("Settings", "TargetParameter", 20)
        msVBATargetLong = oIni.LoadData("Settings", "VBATargetLong", "")
        msVBATargetshort = oIni.LoadData("Settings", "VBATargetShort", "")
        mbCollect = oIni.LoadData("Samples", "Collect", False)

        ' Whether data collection finished survives across sessions through this ini value.
        mbDataCollectionComplete = oIni.LoadData("Samples", "Collected", False)

    End Sub

    ''' <summary>
    ''' Checks the two input tables against the expected schema: each column's type, size and
    ''' nullability, the primary key and the exact number of fields. Plain And runs every check even
    ''' after one fails, and any failure raises an error that stops LoadSettings.
    ''' </summary>
    Private Sub ValidateTables(ByVal oConn As CADOConnection)
        Dim bSucceeded As Boolean

        'Validate the input table.
        bSucceeded = oConn.FieldTypeCheck(msUniqueID & INPUTS_TABLE, "Number", OleDb.OleDbType.Integer, 0, True, False, Nothing)
        bSucceeded = bSucceeded And oConn.FieldTypeCheck(msUniqueID & INPUTS_TABLE, "Measurement", OleDb.OleDbType.WChar, 255, True, False, Nothing)
        bSucceeded = bSucceeded And oConn.FieldTypeCheck(msUniqueID & INPUTS_TABLE, "Condition", OleDb.OleDbType.WChar, 255, True, False, Nothing)
        bSucceeded = bSucceeded And oConn.FieldTypeCheck(msUniqueID & INPUTS_TABLE, "Symbol", OleDb.OleDbType.WChar, 255, True, False, Nothing)
        bSucceeded = bSucceeded And oConn.FieldTypeCheck(msUniqueID & INPUTS_TABLE, "Timeframe", OleDb.OleDbType.Integer, 0, True, False, Nothing)
        bSucceeded = bSucceeded And oConn.FieldTypeCheck(msUniqueID & INPUTS_TABLE, "Dynamic", OleDb.OleDbType.Boolean, 0, True, False, Nothing)
        bSucceeded = bSucceeded And oConn.FieldTypeCheck(msUniqueID & INPUTS_TABLE, "Tolerance", OleDb.OleDbType.Integer, 0, True, False, Nothing)
        bSucceeded = bSucceeded And oConn.FieldTypeCheck(msUniqueID & INPUTS_TABLE, "Signal", OleDb.OleDbType.Integer, 0, True, False, Nothing)
        bSucceeded = bSucceeded And oConn.FieldTypeCheck(msUniqueID & INPUTS_TABLE, "Type", OleDb.OleDbType.Integer, 0, True, False, Nothing)
        bSucceeded = bSucceeded And oConn.PrimaryKeyCheck(msUniqueID & INPUTS_TABLE, New String() {"Number"})
        ' Nine fields in the inputs table and four in the parameters table; an extra column fails
        ' the check just like a missing one.
        bSucceeded = bSucceeded And oConn.NumFieldCheck(msUniqueID & INPUTS_TABLE, 9)

        'Validate the System Params table.
        bSucceeded = bSucceeded And oConn.FieldTypeCheck(msUniqueID & SYSTEMPARAMS_TABLE, "Number", OleDb.OleDbType.Integer, 0, True, False, Nothing)
        bSucceeded = bSucceeded And oConn.FieldTypeCheck(msUniqueID & SYSTEMPARAMS_TABLE, "Parameter", OleDb.OleDbType.Integer, 0, True, False, Nothing)
        bSucceeded = bSucceeded And oConn.FieldTypeCheck(msUniqueID & SYSTEMPARAMS_TABLE, "ParameterName", OleDb.OleDbType.WChar, 255, True, False, Nothing)
        bSucceeded = bSucceeded And oConn.FieldTypeCheck(msUniqueID & SYSTEMPARAMS_TABLE, "Value", OleDb.OleDbType.Single, 0, True, False, Nothing)
        bSucceeded = bSucceeded And oConn.PrimaryKeyCheck(msUniqueID & SYSTEMPARAMS_TABLE, New String() {"Number", "Parameter"})
        bSucceeded = bSucceeded And oConn.NumFieldCheck(msUniqueID & SYSTEMPARAMS_TABLE, 4)

        'Inform the user on failure and do not process any further.
        If Not bSucceeded Then
            Err.Raise(-1, "CBlockScoring.ValidateTables", "The strategy database has an incorrect schema, and cannot be loaded!")
        End If

    End Sub

    Private Sub CreateAllTables(ByVal oConn As CADOConnection, ByVal oIni As CIni)
        'Create variable and system parameters table. They are needed for everything.
        If Not oConn.TableExists(msUniqueID & INPUTS_TABLE) Then
            CreateVariableTable(oConn)
        End If
        If Not oConn.TableExists(msUniqueID & SYSTEMPARAMS_TABLE) Then
            CreateSystemParamsTable(oConn)
        End If
    End Sub

    ''' <summary>
    ''' Creates the _Data-L or _Data-S table that holds collected samples: Rec as key, symbol,
    ''' signal and target dates, the target, then one float and one bit column per input and a Use
    ''' flag. With two inputs the order is Input1, Input2, Condition1, Condition2; SaveDataToTable
    ''' lists its columns in the same order.
    ''' </summary>
    Private Sub CreateDataTable(ByVal nNumInputs As Integer, ByVal bLong As Boolean)
        Dim oConn As CADOConnection
        Dim sDataName As String
        Dim sSQLStatement As String
        Dim lCounter As Integer

        oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msStrategyPath)

        'Create the data table.
        sDataName = msUniqueID & IIf(bLong, "_Data-L", "_Data-S")
        sSQLStatement = "CREATE TABLE [" & sDataName
        sSQLStatement &= "] (" & _
            "[Rec]                  INT NOT NULL, " & _
            "[Symbol]                TEXT(255) NOT NULL, " & _
            "[Date]                  DATE NOT NULL, " & _
            "[TargetDate]            DATE NOT NULL, " & _
            "[Target]                FLOAT NOT NULL, "
        ' nNumInputs is the per-direction count from CountInputs, which matches the row count
        ' FormatData later builds for that direction.
        For lCounter = 1 To nNumInputs
            sSQLStatement &= "[Input" & lCounter & "]   FLOAT NOT NULL, "
        Next
        For lCounter = 1 To nNumInputs
            sSQLStatement &= "[Condition" & lCounter & "]   BIT NOT NULL, "
        Next
        sSQLStatement &= "[Use]   BIT NOT NULL, "
        sSQLStatement &= "Primary Key ([Rec]))"
        oConn.Open()
        oConn.ExecuteNonQuery(sSQLStatement)
        oConn.Close()
        oConn = Nothing

    End Sub

    Private Sub CreateVariableTable(ByVal oConn As CADOConnection)
        Dim sSQL As String

        ' The schema here must match ValidateTables: nine fields keyed on Number.
        sSQL = "CREATE TABLE [" & msUniqueID & "_Variables] " & _
               "([Number]             INT NOT NULL, " & _
               "[Measurement]         TEXT(255) NOT NULL, " & _
               "[Condition]           TEXT(255) NOT NULL, " & _
               "[Symbol]              TEXT(255) NOT NULL, " & _
               "[Timeframe]           INT NOT NULL, " & _
               "[Dynamic]             BIT NOT NULL, " & _
               "[Tolerance]           INT NOT NULL, " & _
               "[Signal]              INT NOT NULL, " & _
               "[Type]                INT NOT NULL, " & _
               "Primary Key ([Number]))"
        oConn.ExecuteNonQuery(sSQL)

    End Sub

    Private Sub CreateSystemParamsTable(ByVal oConn As CADOConnection)
        Dim sSQL As String

        ' Four fields with a composite key (Number, Parameter), so each input can have several
        ' numbered parameters.
        sSQL = "CREATE TABLE [" & msUniqueID & "_SystemParams] " & _
               "([Number]             INT NOT NULL, " & _
               "[Parameter]           INT NOT NULL, " & _
               "[ParameterName]       TEXT(255) NOT NULL, " & _
               "[Value]               SINGLE NOT NULL, " & _
               "Primary Key ([Number], [Parameter]))"
        oConn.ExecuteNonQuery(sSQL)

    End Sub

    ''' <summary>
    ''' Replaces the rows for one name in the block's _Parameters table: the old rows are deleted,
    ''' then one row per indicator parameter is inserted with its index, name and value. Strings are
    ''' inlined through SQLFixup and values through NumericToUS.
    ''' </summary>
    Private Sub AddInputParameter(ByVal oConnection As CADOConnection, ByVal oIndicator As INSPlottable, ByVal sName As String)
        Dim sSQL As String
        Dim nParameter As Integer
        Dim fValue As Single

        sSQL = "DELETE FROM [" & msUniqueID & "_Parameters] " & _
               "WHERE [Name]='" & SQLFixup(sName) & "'"
        oConnection.ExecuteNonQuery(sSQL)

        ' Parameter indexes run from 0 to NumParameters - 1; an indicator with no parameters
        ' leaves the name with no rows.
        For nParameter = 0 To oIndicator.NumParameters - 1
            fValue = oIndicator.ParameterValue(CType(nParameter, Int16))
            sSQL = "INSERT INTO [" & msUniqueID & "_Parameters] " & _
                   "([Name], [Parameter], [ParameterName], [Value]) " & _
                   "VALUES ('" & SQLFixup(sName) & "', " & nParameter & _
                    ", '" & SQLFixup(CType(oIndicator, CPlottableBase).ParameterName(CType(nParameter, Int16))) & "', " & NumericToUS(fValue) & ")"
            oConnection.ExecuteNonQuery(sSQL)
        Next

    End Sub

    ''' <summary>
    ''' Replaces the in-memory input tables with fresh reads ordered by Number (and Parameter),
    ''' disposing the old ones first, and relates them again in mdsData.
    ''' </summary>
    Private Sub LoadInputs(ByVal oConnection As CADOConnection)

        'Get System data.
        If Not (mdtNNInputs Is Nothing) Then
            mdtNNInputs.Dispose()
        End If
        If Not (mdtSystemParams Is Nothing) Then
            mdtSystemParams.Dispose()
        End If
        If Not (mdsData Is Nothing) Then
            mdsData.Dispose()
        End If
        mdtNNInputs = oConnection.GetDataTable("SELECT * FROM [" & msUniqueID & "_Variables] ORDER BY Number ASC", msUniqueID & INPUTS_TABLE)
        mdtSystemParams = oConnection.GetDataTable("SELECT * FROM [" & msUniqueID & "_SystemParams] ORDER BY Number ASC, Parameter ASC", msUniqueID & SYSTEMPARAMS_TABLE)
        ' The relation joins each input row to its parameter rows by Number.
        mdsData = CADOConnection.ConnectTables("Parameters", mdtNNInputs, "Number", mdtSystemParams, "Number")

    End Sub

    ''' <summary>
    ''' Creates the two matrices if missing, points them at msStrategyPath, sets their input counts
    ''' from mcolInputs and applies the ini settings to each. mcolInputs must already be built.
    ''' </summary>
    Private Sub InitMatrices(ByVal sPath As String, ByVal oIni As CIni)

        'Setup the Neural Network
        If moLongMatrix Is Nothing Then
            moLongMatrix = New CMatrix
        End If
        moLongMatrix.Path = msStrategyPath
        ' Inputs marked short-only are not counted for the long matrix, and long-only inputs are
        ' not counted for the short one.
        moLongMatrix.Inputs = CShort(CountInputs(mcolInputs, True))

        LoadINISettings(moLongMatrix, oIni)

        If moShortMatrix Is Nothing Then
            moShortMatrix = New CMatrix
        End If
        moShortMatrix.Path = msStrategyPath
        moShortMatrix.Inputs = CShort(CountInputs(mcolInputs, False))

        LoadINISettings(moShortMatrix, oIni)

    End Sub

    ''' <summary>
    ''' Applies the same ini values to whichever matrix it is given, so long and short matrices
    ''' always share bins, population, epochs, TrainFor, Global and the training period. It also
    ''' refreshes a few block fields.
    ''' </summary>
    Public Sub LoadINISettings(ByRef oMatrix As CMatrix, ByVal oIni As CIni)
        Dim sNativeInfo As String = String.Empty

        Try

            oMatrix.NumBins = oIni.LoadData("Settings", "Order", 10)		'Default order is 10.
            oMatrix.Automatic = oIni.LoadData("Settings", "Automatic", True)		'Default is automatic initialization.
            oMatrix.Population = oIni.LoadData("Settings", "Population", 100)        'Default population is 100.
            oMatrix.Survivors = oIni.LoadData("Settings", "Survivors", 5)              'Default survivors is 5.
            oMatrix.MutationRate = oIni.LoadData("Settings", "Mutation", 10)              'Default mutation is 10.
            oMatrix.MaxSamples = oIni.LoadData("Settings", "MaxSamples", 10000)  'Default max samples is 10000.
            oMatrix.Epochs = oIni.LoadData("Convergence", "Epochs", 1000)        'Default epochs is 1000.
            oMatrix.ConvergenceStop = oIni.LoadData("Convergence", "ConvergenceStop", 100)           'Default convergence stop is 100.
            oMatrix.DataMining = oIni.LoadData("Convergence", "DataMining", False)

            ' TrainFor 0 is the default when the ini has no value.
            oMatrix.TrainFor = oIni.LoadData("Settings", "TrainFor", 0)
            oMatrix.BackTest = oIni.LoadData("TrainPeriod", "BackTest", True)
            oMatrix.BarsPriorTo = oIni.LoadData("TrainPeriod", "NumBars", 1000)
            oMatrix.LastDate = oIni.LoadData("TrainPeriod", "LastDate", Today())

            oMatrix.Global = oIni.LoadData("Settings", "Global", True)
            oMatrix.Manual = oIni.LoadData("Settings", "Manual", False)

            ' The shown symbol only matters for per-symbol matrices, so it is read only when
            ' Global is off.
            If Not oMatrix.Global Then
                msSelectedSymbol = oIni.LoadData("Settings", "ShowSymbol", "")
            End If

            mbLogScore = oIni.LoadData("Settings", "LogScore", False)
            msVBATargetLong = oIni.LoadData("Settings", "VBATargetLong", "")
            msVBATargetshort = oIni.LoadData("Settings", "VBATargetShort", "")

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

    ''' <summary>
    ''' Writes every setting that ApplySettings and LoadINISettings read back, plus view state and
    ''' input counts. Matrix settings come from the long matrix only, which is why both matrices end
    ''' up equal on reload.
    ''' </summary>
    Friend Sub SaveINISettings(ByVal oIni As CIni)

        SaveStop(oIni, moStopNBar)

        SaveStop(oIni, moStopNPP)

        ' Both cutoffs are saved separately, so the older ScoreCutoff value is only a fallback for
        ' files that lack them.
        oIni.SaveData("LongCutoff", "Value", mfLongCutOff)
        oIni.SaveData("ShortCutoff", "Value", mfShortCutoff)
        oIni.SaveData("TargetCutoff", "Value", mbTargetCutoff)

        oIni.SaveData("Train", "Value", mbRetrain)
        oIni.SaveData("TargetType", "Value", mnTargetType)

        'Training sample settings.
        oIni.SaveData("Samples", "StartDate", mdTrainDateStart)
        oIni.SaveData("Samples", "EndDate", mdTrainDateEnd)

        'Viewing options.
        oIni.SaveData("Settings", "ShowLong", mbShowLongSettings)
        oIni.SaveData("Settings", "ShowSymbol", CStr(IIf(msSelectedSymbol Is Nothing, "", msSelectedSymbol)))
        oIni.SaveData("Settings", "ShowDate", mdSelectedDate)
        oIni.SaveData("Settings", "ShowIndividual", mnSelectedIndividual)
        oIni.SaveData("Settings", "TargetParameter", mfTargetParameter)
        ' Per-direction input counts are stored for display; loading recounts from mcolInputs
        ' instead.
        oIni.SaveData("Settings", "InputsLong", CountInputs(mcolInputs, True))
        oIni.SaveData("Settings", "InputsShort", CountInputs(mcolInputs, False))

        oIni.SaveData("Settings", "Automatic", moLongMatrix.Automatic)
        oIni.SaveData("Settings", "TrainFor", moLongMatrix.TrainFor)

        oIni.SaveData("Settings", "Order", moLongMatrix.NumBins)
        oIni.SaveData("Settings", "Automatic", moLongMatrix.Automatic)
        oIni.SaveData("Settings", "Population", moLongMatrix.Population)
        oIni.SaveData("Settings", "Survivors", moLongMatrix.Survivors)
        oIni.SaveData("Settings", "Mutation", moLongMatrix.MutationRate)
        oIni.SaveData("Settings", "MaxSamples", moLongMatrix.MaxSamples)
        oIni.SaveData("Convergence", "Epochs", moLongMatrix.Epochs)
        oIni.SaveData("Convergence", "ConvergenceStop", moLongMatrix.ConvergenceStop)
        oIni.SaveData("Convergence", "DataMining", moLongMatrix.DataMining)

        oIni.SaveData("TrainPeriod", "BackTest", moLongMatrix.BackTest)
        oIni.SaveData("TrainPeriod", "NumBars", moLongMatrix.BarsPriorTo)
        oIni.SaveData("TrainPeriod", "LastDate", moLongMatrix.LastDate)

        oIni.SaveData("Settings", "Global", moLongMatrix.Global)

        oIni.SaveData("Settings", "LogScore", mbLogScore)

        oIni.SaveData("Settings", "VBATargetLong", msVBATargetLong)
        oIni.SaveData("Settings", "VBATargetShort", msVBATargetshort)

        ' Collection state is saved so a later session can offer resume through Trainable.
        oIni.SaveData("Samples", "Collected", mbDataCollectionComplete)
        oIni.SaveData("Samples", "Collect", mbCollect)

        oIni.SaveData("General", "SettingsDate", mdSettingsDate)

    End Sub

    ''' <summary>
    ''' Writes the cached result tables into the database behind oConn. For each matrix table the
    ''' matrix first gets its bin array from the input types and creates its tables there; grids,
    ''' output grids, certainty and stats tables are then copied. Tables that are Nothing are
    ''' skipped.
    ''' </summary>
    Private Sub CopyMatrices(ByVal oConn As CADOConnection)
        Dim sSQLTemplate As String
        Dim sSQLStatement As String
        Dim dtTemp As DataTable
        Const sORDER_END As String = "] ORDER BY ID ASC"
        Const sORDER_EPOCH_END As String = "] ORDER BY Epoch ASC"
        Const sORDER_BIN_END As String = "] ORDER BY Bin ASC"

        ' Each target is "SELECT * FROM [id_<suffix>] ORDER BY ..." with the same orderings
        ' GetObjectData uses to read them.
        sSQLTemplate = "SELECT * FROM [" & msUniqueID

        If mdtMatrixL IsNot Nothing Then
            ' The bin array comes from the per-direction input types, so the matrix tables created
            ' here have columns matching the current inputs.
            moLongMatrix.SetBinArray(GetInputTypes(mcolInputs, True))
            oConn.Open()
            moLongMatrix.CreateAllTables(oConn, True, msUniqueID, True)
            oConn.Close()

            sSQLStatement = sSQLTemplate & "_Matrix-L" & sORDER_END & EditOrderStatement()
            dtTemp = CADOConnection.CopyAdd(mdtMatrixL)
            oConn.Update(dtTemp, sSQLStatement)
            If dtTemp IsNot Nothing Then
                dtTemp.Dispose()
                dtTemp = Nothing
            End If
        End If

        If mdtMatrixS IsNot Nothing Then
            moShortMatrix.SetBinArray(GetInputTypes(mcolInputs, False))
            oConn.Open()
            moShortMatrix.CreateAllTables(oConn, False, msUniqueID, True)
            oConn.Close()

            sSQLStatement = sSQLTemplate & "_Matrix-S" & sORDER_END & EditOrderStatement()
            dtTemp = CADOConnection.CopyAdd(mdtMatrixS)
            oConn.Update(dtTemp, sSQLStatement)
            If dtTemp IsNot Nothing Then
                dtTemp.Dispose()
                dtTemp = Nothing
            End If
        End If

        If mdtGridL IsNot Nothing Then
            sSQLStatement = sSQLTemplate & "_Grid-L" & sORDER_END & EditOrderStatement()
            dtTemp = CADOConnection.CopyAdd(mdtGridL)
            oConn.Update(dtTemp, sSQLStatement)
            If dtTemp IsNot Nothing Then
                dtTemp.Dispose()
                dtTemp = Nothing
            End If
        End If
        If mdtGridS IsNot Nothing Then
            sSQLStatement = sSQLTemplate & "_Grid-S" & sORDER_END & EditOrderStatement()
            dtTemp = CADOConnection.CopyAdd(mdtGridS)
            oConn.Update(dtTemp, sSQLStatement)
            If dtTemp IsNot Nothing Then
                dtTemp.Dispose()
                dtTemp = Nothing
            End If
        End If

        If mdtOutputGridL IsNot Nothing Then
            sSQLStatement = sSQLTemplate & "_OutputGrid-L" & sORDER_END & EditOrderStatement()
            dtTemp = CADOConnection.CopyAdd(mdtOutputGridL)
            oConn.Update(dtTemp, sSQLStatement)
            If dtTemp IsNot Nothing Then
                dtTemp.Dispose()
                dtTemp = Nothing
            End If
        End If
        If mdtOutputGridS IsNot Nothing Then
            sSQLStatement = sSQLTemplate & "_OutputGrid-S" & sORDER_END & EditOrderStatement()
            dtTemp = CADOConnection.CopyAdd(mdtOutputGridS)
            oConn.Update(dtTemp, sSQLStatement)
            If dtTemp IsNot Nothing Then
                dtTemp.Dispose()
                dtTemp = Nothing
            End If
        End If

        If mdtCertaintyL IsNot Nothing Then
            sSQLStatement = sSQLTemplate & "_Certainty-L" & sORDER_EPOCH_END & EditOrderStatement()
            dtTemp = CADOConnection.CopyAdd(mdtCertaintyL)
            oConn.Update(dtTemp, sSQLStatement)
            If dtTemp IsNot Nothing Then
                dtTemp.Dispose()
                dtTemp = Nothing
            End If
        End If
        If mdtCertaintyS IsNot Nothing Then
            sSQLStatement = sSQLTemplate & "_Certainty-S" & sORDER_EPOCH_END & EditOrderStatement()
            dtTemp = CADOConnection.CopyAdd(mdtCertaintyS)
            oConn.Update(dtTemp, sSQLStatement)
            If dtTemp IsNot Nothing Then
                dtTemp.Dispose()
                dtTemp = Nothing
            End If
        End If

        Dim lCount As Integer
        If madtStatsL IsNot Nothing Then
            ' Stats tables are written back by position: element 0 goes to _Stats1, element 1 to
            ' _Stats2, and so on.
            For lCount = 1 To madtStatsL.Length
                sSQLStatement = sSQLTemplate & "_Stats" & lCount & "-L" & sORDER_BIN_END & EditOrderStatement()
                dtTemp = CADOConnection.CopyAdd(madtStatsL(lCount - 1))
                oConn.Update(dtTemp, sSQLStatement)
                If dtTemp IsNot Nothing Then
                    dtTemp.Dispose()
                    dtTemp = Nothing
                End If
            Next
        End If
        If madtStatsS IsNot Nothing Then
            For lCount = 1 To madtStatsS.Length
                sSQLStatement = sSQLTemplate & "_Stats" & lCount & "-S" & sORDER_BIN_END & EditOrderStatement()
                dtTemp = CADOConnection.CopyAdd(madtStatsS(lCount - 1))
                oConn.Update(dtTemp, sSQLStatement)
                If dtTemp IsNot Nothing Then
                    dtTemp.Dispose()
                    dtTemp = Nothing
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Per-symbol matrices store rows for several symbols, so their result tables are also ordered
    ''' by Symbol; global ones order only by the key column.
    ''' </summary>
    Private Function EditOrderStatement() As String
        Dim sRet As String

        sRet = ""
        If Not moLongMatrix.Global Then sRet &= ", Symbol ASC"

        EditOrderStatement = sRet
    End Function

    ''' <summary>
    ''' Returns True when the direction is in use but its data table does not exist yet (count 0),
    ''' meaning the caller should create it. Returns False with count 0 when the direction is not
    ''' trained, and False with the row count when the table exists. Rows are counted through DAO.
    ''' </summary>
    Private Function CountSamples(ByVal bLong As Boolean, ByRef nSamples As Integer) As Boolean
        Dim bRet As Boolean
        Dim sSQL As String
        Dim oRS As Recordset
        Dim oDB As Database
        Dim sDataName As String

        ' Disabled directions report zero samples and never ask for a table; each side reads
        ' TrainFor from its own matrix here.
        If bLong Then
            If moLongMatrix.TrainFor = CMatrix.enuTrainFor.enuTrainForShort Then
                nSamples = 0
                Return False
            End If
            sDataName = msUniqueID & "_Data-L"
        Else
            If moShortMatrix.TrainFor = CMatrix.enuTrainFor.enuTrainForLong Then
                nSamples = 0
                Return False
            End If
            sDataName = msUniqueID & "_Data-S"
        End If

        'Check to see if the table actually exists.
        Dim oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msStrategyPath)
        Dim bTableExists As Boolean


        oConn.Open()
        bTableExists = oConn.TableExists(sDataName)
        oConn.Close()
        oConn.Dispose()

        If Not bTableExists Then
            nSamples = 0
            bRet = True
        Else
            oDB = goDBEngine.OpenDatabase(msStrategyPath, False, False)

            sSQL = "SELECT COUNT(*) AS RecNum FROM [" & sDataName & "]"

            oRS = oDB.OpenRecordset(sSQL, RecordsetTypeEnum.dbOpenDynaset)
            nSamples = oRS.Fields("RecNum").Value
            oRS.Close()

            'Clean up.
            oDB.Close()
            ' An existing table, even an empty one, returns False, so PerformDataCollection does
            ' not try to create it again.
            bRet = False
        End If
        Return bRet

    End Function

    Private Sub RemoveEmptyTables()
        RemoveEmptyDataTable(True)
        RemoveEmptyDataTable(False)
    End Sub

    ''' <summary>
    ''' Drops the direction's data table when it exists and holds no rows, so an empty table is not
    ''' kept in the file.
    ''' </summary>
    Private Sub RemoveEmptyDataTable(ByVal bLong As Boolean)
        Dim nSamples As Integer
        Dim sDataName As String

        sDataName = msUniqueID & IIf(bLong, "_Data-L", "_Data-S")

        'Check to see if the table actually exists.
        Dim oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msStrategyPath)
        Dim bTableExists As Boolean


        oConn.Open()
        bTableExists = oConn.TableExists(sDataName)
        oConn.Close()
        ' CountSamples opens its own connection, which is why this one is closed before the count.
        If bTableExists Then
            CountSamples(bLong, nSamples)
            If nSamples <= 0 Then
                oConn.Open()
                oConn.ExecuteNonQuery("DROP TABLE [" & sDataName & "]")
                oConn.Close()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reapplies the ini to both matrices, then rebuilds matMatrix from the stored results.
    ''' </summary>
    Private Sub InitializeNetworksFromDB(ByVal oIni As CIni)

        'Initialize now that we have the correct INI settings (either true or default)
        LoadINISettings(moLongMatrix, oIni)
        LoadINISettings(moShortMatrix, oIni)

        ' We need to load the per symbol matrices here.
        LoadNetworksFromDB(oIni)

    End Sub

    ''' <summary>
    ''' Rebuilds matMatrix from the result tables in the strategy file. When matrices are per symbol
    ''' and trained nets exist, one entry is made per trained symbol; otherwise a single entry with
    ''' no symbol. The result tables are read once, and every entry gets fresh matrix objects filled
    ''' from them for its symbol. moLongMatrix and moShortMatrix end up pointing at the last entry's
    ''' matrices.
    ''' </summary>
    Public Sub LoadNetworksFromDB(ByVal oIni As CIni)
        Dim nCounter As Integer
        Dim asSymbols() As String
        Dim sSymbol As String
        Dim oConnection As CADOConnection
        Dim nArrayBound As Integer
        Dim dtLongMatrix As DataTable
        Dim dtLongGrid As DataTable
        Dim dtLongOutputGrid As DataTable
        Dim dtLongCertainty As DataTable
        Dim dtLongStats() As DataTable
        Dim dtShortMatrix As DataTable
        Dim dtShortGrid As DataTable
        Dim dtShortOutputGrid As DataTable
        Dim dtShortCertainty As DataTable
        Dim dtShortStats() As DataTable
        Dim bLongMatrixExists As Boolean
        Dim bShortMatrixExists As Boolean
        Dim bPerSymbolMatrices As Boolean
        Dim bGood As Boolean
        Dim nMatrix As Integer
        Dim sNativeInfo As String = String.Empty

        Try
            ' Initialize our count of how many matrix sets we have.
            nArrayBound = 1

            ' See if we have anything in the Consensus Matrix table.
            oConnection = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msStrategyPath)
            oConnection.Open()
            ' One call reports both directions, since the existence check is made through the long
            ' matrix for the whole block.
            moLongMatrix.CheckMatrixExistance(oConnection, msUniqueID, bLongMatrixExists, bShortMatrixExists)
            bGood = bLongMatrixExists Or bShortMatrixExists

            ' If we have some data see if we have VBAs per symbol and if so, are they trained?
            If bGood Then
                If moLongMatrix.Global = False Then
                    ' We want per symbol for both long and short so they should both be trained
                    ' but we can't be sure and only need one, so assume that one is true and check for the other later.
                    bPerSymbolMatrices = moLongMatrix.GetTrainedNets(oConnection, msUniqueID, asSymbols)
                    If (bPerSymbolMatrices) Then
                        ' One array slot per trained symbol; without per-symbol nets the bound
                        ' stays 1.
                        nArrayBound = asSymbols.Length
                    End If
                End If
            End If

            ' Now check the global matrices through the matrix object.
            If bGood Then
                ' A failed table load sets bGood False, and then matMatrix is left as it was.
                If bLongMatrixExists Then
                    bGood = moLongMatrix.LoadDataTables(oConnection, True, msUniqueID, dtLongMatrix, dtLongGrid, dtLongOutputGrid, dtLongCertainty, dtLongStats)
                End If
            End If
            If bGood Then
                If bShortMatrixExists Then
                    bGood = moLongMatrix.LoadDataTables(oConnection, False, msUniqueID, dtShortMatrix, dtShortGrid, dtShortOutputGrid, dtShortCertainty, dtShortStats)
                End If
            End If

            ' We must have gotten at least one good matrix if the matrix existed in in the DB.
            If bGood Then
                ' Setup the array of ConsensusMatrices, one per symbol
                ReDim matMatrix(nArrayBound - 1)
                ' nMatrix moves in step with nCounter, so entry n holds symbol asSymbols(n).
                For nCounter = 0 To nArrayBound - 1
                    ' Now load the actual data
                    If bPerSymbolMatrices Then
                        ' Every symbol should have a matrix array and if it is trained it will have a Long/Short matrix, but maybe not both so check.
                        sSymbol = asSymbols(nCounter)
                    End If

                    matMatrix(nMatrix) = New CSymbolMatrix

                    If bLongMatrixExists Then
                        ' Setup the Neural Network
                        moLongMatrix = New CMatrix
                        ' Settings and input count are applied before LoadMatrix so the matrix is
                        ' sized for the current inputs when its data is loaded.
                        LoadINISettings(moLongMatrix, oIni)
                        moLongMatrix.Inputs = CShort(CountInputs(mcolInputs, True))

                        moLongMatrix.LoadMatrix(dtLongMatrix, dtLongGrid, dtLongOutputGrid, sSymbol, modAIUtils.GetInputTypes(mcolInputs, True))
                        moLongMatrix.SetBinArray(GetInputTypes(mcolInputs, True))

                        ' add last one
                        matMatrix(nMatrix).LongMatrix = New CMatrix
                        matMatrix(nMatrix).LongMatrix = moLongMatrix
                    End If

                    If bShortMatrixExists Then
                        ' Setup the Neural Network
                        moShortMatrix = New CMatrix
                        LoadINISettings(moShortMatrix, oIni)
                        moShortMatrix.Inputs = CShort(CountInputs(mcolInputs, False))

                        moShortMatrix.LoadMatrix(dtShortMatrix, dtShortGrid, dtShortOutputGrid, sSymbol, modAIUtils.GetInputTypes(mcolInputs, False))
                        moShortMatrix.SetBinArray(GetInputTypes(mcolInputs, False))

                        ' add last one
                        matMatrix(nMatrix).ShortMatrix = New CMatrix
                        matMatrix(nMatrix).ShortMatrix = moShortMatrix
                    End If

                    ' Without per-symbol nets sSymbol is never assigned, so the single entry has
                    ' no symbol.
                    matMatrix(nMatrix).Symbol = sSymbol
                    nMatrix += 1
                Next
            End If

            oConnection.Close()
            oConnection.Dispose()
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Prepares a collection run: records the main timeframe, rebuilds stops from the ini, stores
    ''' the timeframe, deletes old results unless collecting is kept on, and refreshes the sample
    ''' counts. With no samples on either side, completion and the date range are reset.
    ''' </summary>
    Private Sub InitializeDataCollection()
        Dim oIni As CIni

        'Initialize learning variables.
        mnTrainPeriodicity = goGlobals.MainPeriodicity
        mnTrainCompression = goGlobals.MainCompression

        oIni = New CIni(msStrategyPath, msUniqueID)
        ' Stops are rebuilt from the stored settings so every collected target uses the saved exit
        ' rules.
        InitStops(oIni, msStrategyPath, moTradePlans, moStops, moStopNBar, moStopNPP, mbTradePlan, True)
        oIni.SaveData("Train", "Periodicity", mnTrainPeriodicity)
        oIni.SaveData("Train", "Compression", mnTrainCompression)
        oIni.Dispose()

        ' In collect mode earlier results stay, so new samples are added to the existing data
        ' tables.
        If Not mbCollect Then CMatrix.DeleteResults(msStrategyPath, msUniqueID, False)

        CountSamples(True, mnLongSamples)
        CountSamples(False, mnShortSamples)
        ' Resetting the dates to today and the empty sentinel lets the first collected window set
        ' both ends.
        If (mnLongSamples = 0) And (mnShortSamples = 0) Then
            mbDataCollectionComplete = False
            mdTrainDateStart = Today()
            mdTrainDateEnd = #1/1/1970#
        End If

    End Sub

    ''' <summary>
    ''' Adds one series' samples to the data tables when it matches the training timeframe: missing
    ''' tables are created, samples are collected and saved, and the training date range is widened
    ''' to cover the window used.
    ''' </summary>
    Private Sub PerformDataCollection(ByVal oDP As CNSDPBase, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal tSettings As TypeAnalyzeSettings, ByVal oSymbol As INSSymbol, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase)
        Dim nStartTrain As Integer
        Dim nEndTrain As Integer

        ' Series on any other timeframe are skipped, so all samples share the timeframe captured
        ' at initialization.
        If (oDP.Periodicity = mnTrainPeriodicity) Then
            If (oDP.Compression = mnTrainCompression) Then

                'Grab the data.
                If CountSamples(True, mnLongSamples) Then
                    'Create the data table.
                    CreateDataTable(CountInputs(mcolInputs, True), True)
                End If

                ' CountSamples also refreshes the row counts that SaveDataToTable uses to number
                ' new rows.
                If CountSamples(False, mnShortSamples) Then
                    'Create the data table.
                    CreateDataTable(CountInputs(mcolInputs, False), False)
                End If

                'Filter application has been completed and we need to assign the neural net score.
                CollectData(oDP, oSymbol, lStartRec, lNumRec, tSettings, oSignals, oResult)

                'Get the range of records that we're using for training.
                GetTrainingPeriod(moLongMatrix.LastDate, moLongMatrix.BarsPriorTo, moLongMatrix.BackTest, oDP, lStartRec, lNumRec, tSettings, moLongMatrix.WarmUp, nStartTrain, nEndTrain)

                ' GetTrainingPeriod gives a start record and a record count, so the window's last
                ' date is at start + count: start 100 and count 50 give the date of record 150.
                If (oDP.Date(nStartTrain) < mdTrainDateStart) Then
                    mdTrainDateStart = oDP.Date(nStartTrain)
                End If
                If (nEndTrain > 0) AndAlso (oDP.Date(nStartTrain + nEndTrain) > mdTrainDateEnd) Then
                    mdTrainDateEnd = oDP.Date(nStartTrain + nEndTrain)
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Trains the matrices for one symbol during the per-symbol pass, only when retraining,
    ''' authorized for the symbol type, using per-symbol matrices, and the symbol has no trained
    ''' matrix yet. Sample values are written to the ini so they appear during training.
    ''' </summary>
    Private Sub TrainPerSymbol(ByVal oSymbol As INSSymbol)
        Dim oIni As CIni
        Dim sSymbol As String

        If mbRetrain Then
            If goSecurity.AuthorizedARM4(oSymbol.SymbolType) Then
                If Not moLongMatrix.Global Then
                    sSymbol = oSymbol.Symbol
                    ' Symbol type 6 is identified by its "Commodity" string instead of the symbol,
                    ' the same key LoadLocalMatrix and FormatData use.
                    If (oSymbol.SymbolType = 6) Then
                        sSymbol = oSymbol.GetString("Commodity")
                    End If
                    Dim oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msStrategyPath)
                    oConn.Open()
                    ' Symbols already trained in this file are skipped, so repeating the pass does
                    ' not retrain them.
                    Dim bHasMatrix As Boolean = moLongMatrix.IsTrainedSymbol(oConn, msUniqueID, sSymbol)
                    oConn.Close()
                    oConn.Dispose()
                    If Not bHasMatrix Then
                        oIni = New CIni(msStrategyPath, msUniqueID)
                        InitMatrices(msStrategyPath, oIni)
                        Dim oFrmMP As New frmMatrixRun
                        oFrmMP.Show()
                        ' The runner gets both matrices, the per-direction input types and whether
                        ' to log, and trains on the collected data for this symbol.
                        oFrmMP.Run(msUniqueID, sSymbol, moLongMatrix, moShortMatrix, GetInputTypes(mcolInputs, True), GetInputTypes(mcolInputs, False), Not mbLogScore)
                        oFrmMP.Dispose()
                        'Save some seting just so they show up while training. All of them will be removed after training has finished.
                        oIni.SaveData("Samples", "StartDate", mdTrainDateStart)
                        oIni.SaveData("Samples", "EndDate", mdTrainDateEnd)
                        oIni.SaveData("Samples", "NumLong", 0)
                        oIni.SaveData("Samples", "NumShort", 0)
                        oIni.Dispose()
                        oIni = Nothing
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Final training pass: with global matrices one run covers all collected data (no symbol);
    ''' per-symbol matrices were already trained in TrainPerSymbol. The final tasks run in both
    ''' cases when retraining is on and any authorization exists.
    ''' </summary>
    Private Sub Train()

        If mbRetrain Then
            If goSecurity.AuthorizedARM4Funds Or goSecurity.AuthorizedARM4Stocks Or goSecurity.AuthorizedARM4Futures Then
                'Perform final data gathering.
                If moLongMatrix.Global Then
                    Dim oIni As New CIni(msStrategyPath, msUniqueID)
                    InitMatrices(msStrategyPath, oIni)
                    oIni.Dispose()
                    oIni = Nothing
                    Dim oFrmMP As New frmMatrixRun
                    oFrmMP.Show()
                    oFrmMP.Run(msUniqueID, Nothing, moLongMatrix, moShortMatrix, GetInputTypes(mcolInputs, True), GetInputTypes(mcolInputs, False), Not mbLogScore)
                    oFrmMP.Dispose()
                End If

                ' Runs for per-symbol matrices too, so their results are counted, stored and
                ' reloaded.
                PerformFinalTasks()
            End If
        End If

    End Sub

    ''' <summary>
    ''' After training: when any matrix exists, the sample counts are refreshed, retraining is
    ''' switched off, sample info is written and the networks are reloaded. Empty data tables are
    ''' then dropped and the database is compacted.
    ''' </summary>
    Private Sub PerformFinalTasks()
        Dim bLongMatrixExists As Boolean
        Dim bShortMatrixExists As Boolean


        Dim oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msStrategyPath)


        oConn.Open()
        moLongMatrix.CheckMatrixExistance(oConn, msUniqueID, bLongMatrixExists, bShortMatrixExists)
        oConn.Close()
        oConn.Dispose()

        Dim oIni As New CIni(msStrategyPath, msUniqueID)

        If bLongMatrixExists Or bShortMatrixExists Then
            InitMatrices(msStrategyPath, oIni)
            If bLongMatrixExists Then
                CountSamples(True, mnLongSamples)
            End If
            If bShortMatrixExists Then
                CountSamples(False, mnShortSamples)
            End If
            ' Clearing and saving the flag means the next load does not offer training again until
            ' the editor turns it back on.
            mbRetrain = False
            oIni.SaveData("Train", "Value", mbRetrain)

            oIni.SaveData("Samples", "StartDate", mdTrainDateStart)
            oIni.SaveData("Samples", "EndDate", mdTrainDateEnd)
            oIni.SaveData("Samples", "NumLong", mnLongSamples)
            oIni.SaveData("Samples", "NumShort", mnShortSamples)

            InitializeNetworksFromDB(oIni)
        End If

        oIni.Dispose()
        oIni = Nothing

        ' Runs even when no matrix exists, so an empty collection leaves no data tables behind.
        RemoveEmptyTables()
        DBCompact(msStrategyPath)

    End Sub

    Private Sub CalculateTarget(ByVal bLong As Boolean, ByVal oDP As COTDPBase, ByVal oSymbol As INSSymbol, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afTarget() As Single, ByRef anBarsInTrade() As Integer, ByVal tSettings As TypeAnalyzeSettings, ByVal oResult As CVotingResultBase, ByVal anLongScore() As Short, ByVal anShortScore() As Short)
        Dim lColsps(0 To oDP.NumRec - 1) As Integer
        Dim lCounter As Integer

        ' Arrays are sized to the absolute last record, so index n is record n; records before
        ' nStartRec stay 0.
        ReDim anBarsInTrade(nStartRec + nNumRec - 1)
        ReDim afTarget(nStartRec + nNumRec - 1)

        For lCounter = nStartRec To nStartRec + nNumRec - 1
            CalculateTargetPerRecord(bLong, oDP, oSymbol, lCounter, anBarsInTrade, afTarget, tSettings, oResult, anLongScore, anShortScore)
        Next

    End Sub

    ''' <summary>
    ''' Builds the target for one record from the trade GetTargetOrders simulates from that bar,
    ''' using the exits and trade plan in effect. The target type picks profit, APR, a win flag,
    ''' signal-to-noise, excursion, Wilder's risk or a script result; the bars the trade lasts are
    ''' stored for FormatData.
    ''' </summary>
    Private Sub CalculateTargetPerRecord(ByVal bLong As Boolean, ByVal oDP As COTDPBase, ByVal oSymbol As INSSymbol, ByVal nRec As Integer, ByRef anBarsInTrade() As Integer, ByRef afTarget() As Single, ByVal tSettings As TypeAnalyzeSettings, ByVal oResult As CVotingResultBase, ByVal anLongScore() As Short, ByVal anShortScore() As Short)
        Dim oOrder As COrderStrategy
        Dim nBarsInTrade As Integer
        Dim fProfit As Single
        Dim fAPR As Single
        Dim sStrategyName As String

        sStrategyName = System.IO.Path.GetFileNameWithoutExtension(msStrategyPath)

        If modAIUtils.GetTargetOrders(bLong, nRec, oDP, oSymbol, mbTradePlan, moTradePlans, moStops, tSettings, oResult, anLongScore, anShortScore, msUniqueID, sStrategyName, nBarsInTrade, oOrder) = False Then
            ' NaN marks a bar with no trade; FormatData treats it as an invalid sample and
            ' CalculateActualScore leaves its score at 0.
            afTarget(nRec) = Single.NaN
            Exit Sub
        End If
        anBarsInTrade(nRec) = nBarsInTrade
        fProfit = oOrder.fProfitPctGross
        fAPR = oOrder.fAPR

        Select Case mnTargetType

            Case CMatrix.enuTargetType.enuTargetTypeProfitPerTrade
                afTarget(nRec) = fProfit

            Case CMatrix.enuTargetType.enuTargetTypeProfitPYear
                afTarget(nRec) = fAPR

            Case CMatrix.enuTargetType.enuTargetTypeProfitPerTradeBinary
                ' Binary target: a profit of 2.5 gives 1, while 0 or any loss gives 0.
                afTarget(nRec) = IIf(fProfit > 0, 1, 0)

            Case CMatrix.enuTargetType.enuTargetTypeSignalToNoiseRatio
                afTarget(nRec) = modAIUtils.SignalToNoiseRatio(bLong, nRec, nBarsInTrade, oDP)

            Case CMatrix.enuTargetType.enuTargetTypeExcursion
                afTarget(nRec) = modAIUtils.Excursion(bLong, nRec, nBarsInTrade, fProfit, oDP)

            Case CMatrix.enuTargetType.enuTargetTypeWildersRisk
                afTarget(nRec) = modAIUtils.WildersRisk(bLong, nRec, nBarsInTrade, oDP)

            Case CMatrix.enuTargetType.enuTargetTypeVBAScript
                afTarget(nRec) = VBATarget(bLong, nRec, nBarsInTrade, oDP, msVBARootName)

        End Select

    End Sub

    ''' <summary>
    ''' Scores every record in range for one direction: the matching matrix turns the rescaled
    ''' inputs into a prediction, the prediction is rescaled to a score, and the score is stored as
    ''' Short. Raw predictions are kept in afPrediction for the raw-cutoff mode. With logging on,
    ''' actual targets are computed first and each record is appended to the log.
    ''' </summary>
    Private Sub AssignScore(ByVal bLong As Boolean, ByVal oDP As INSDP, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal anVotedSig As Array, ByVal anVotedRec As Array, ByRef anScore() As Short, ByRef afPrediction() As Single, ByVal afData(,) As Single, ByVal abData(,) As Boolean, ByVal oSymbol As INSSymbol, ByRef oSignals As INSVotingSignals, ByVal tSettings As TypeAnalyzeSettings)
        Dim nInputs As Integer
        Dim afInputs() As Single
        Dim abInputs() As Boolean
        Dim anTypes() As Integer
        Dim nChildSigs As Integer

        nInputs = CountInputs(mcolInputs, bLong)
        ReDim afInputs(nInputs - 1)
        ReDim abInputs(nInputs - 1)
        anTypes = GetSignalTypes(mcolInputs)

        If Not oSignals Is Nothing Then
            nChildSigs = oSignals.NumChildSignals
        End If

        ' Both outputs are indexed by absolute record number from 0; records outside the range and
        ' records without a usable matrix or inputs keep 0.
        ReDim afPrediction(0 To nStartRec + nNumRec - 1)
        ReDim anScore(0 To nStartRec + nNumRec - 1)

        Dim fScore As Single
        Dim fPrediction As Single

        Dim afActualValue() As Single
        Dim afActualScore() As Single
        If mbLogScore Then
            CalculateActualScore(oDP, nStartRec + nNumRec - 1, oSymbol, tSettings, Nothing, bLong, anScore, afActualValue, afActualScore)
        End If

        Dim oLocalMatrix As CMatrix
        Dim nCount As Integer
        'Score each record.
        oLocalMatrix = LoadLocalMatrix(bLong, oSymbol)
        For nCount = nStartRec To nStartRec + nNumRec - 1
            fPrediction = 0
            ' CheckGridExistance guards against an untrained matrix; such records get score 0.
            If Not oLocalMatrix Is Nothing AndAlso oLocalMatrix.CheckGridExistance() Then
                anScore(nCount) = 0

                If PerformRescale(oLocalMatrix, afData, abData, bLong, nCount, afInputs, abInputs) Then
                    afPrediction(nCount) = oLocalMatrix.RunFuzzyLogic(afInputs, abInputs)
                    ' A NaN from rescaling becomes 0, so a failed rescale never votes.
                    fScore = oLocalMatrix.RescaleScore(afPrediction(nCount))
                    If Single.IsNaN(fScore) Then
                        fScore = 0.0F
                    Else
                        ' With score cutoffs the value is clamped to 0..100; with raw cutoffs it
                        ' is left as is.
                        If Me.mbTargetCutoff = False Then fScore = System.Math.Max(0.0F, System.Math.Min(100.0F, fScore))
                    End If
                    fPrediction = fScore
                End If
            End If

            ' CShort rounds to the nearest even number on a tie: 57.5 becomes 58 and 56.5 becomes
            ' 56.
            anScore(nCount) = CShort(fPrediction)

            If mbLogScore Then
                LogScore(bLong, oDP, nCount, fScore, afPrediction(nCount), afActualScore(nCount), afActualValue(nCount), IsVotedRec(nCount, anVotedSig, anVotedRec, bLong))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Copies the inputs that apply to one direction from column nRec of the uploaded data into the
    ''' compact arrays. Type 0 applies to both, 1 to long only, 2 to short only. Row 0 of afData is
    ''' not used for inputs, so input n sits in row n. Any infinite or NaN value makes the record
    ''' unusable.
    ''' </summary>
    Private Function PerformRescale(ByVal oFL As CMatrix, ByVal afData(,) As Single, ByVal abData(,) As Boolean, ByVal bLong As Boolean, ByVal nRec As Integer, ByRef afInputs() As Single, ByRef abInputs() As Boolean) As Boolean
        Dim nCounter As Integer
        Dim nInputCount As Integer
        Dim abUseInputs As Boolean
        Dim anSignalTypes() As Integer
        Dim bRet As Boolean

        anSignalTypes = GetSignalTypes(mcolInputs)

        'Add the inputs.
        abUseInputs = True
        nInputCount = 0
        For nCounter = 1 To mcolInputs.Count
            ' With types 0, 2, 1 for inputs 1 to 3, the long side takes inputs 1 and 3 into slots
            ' 0 and 1, and the short side takes inputs 1 and 2.
            If (anSignalTypes(nCounter) = 0) Or CBool(IIf(bLong, anSignalTypes(nCounter) = 1, anSignalTypes(nCounter) = 2)) Then
                afInputs(nInputCount) = afData(nCounter, nRec)
                If Single.IsNegativeInfinity(afInputs(nInputCount)) OrElse Single.IsPositiveInfinity(afInputs(nInputCount)) OrElse Single.IsNaN(afInputs(nInputCount)) Then
                    Return False
                End If
                abInputs(nInputCount) = abData(nCounter, nRec)
                nInputCount = nInputCount + 1
            End If
        Next nCounter

        ' Reaching this line means every selected value was finite.
        bRet = abUseInputs

        Return bRet
    End Function

    ''' <summary>
    ''' Appends one comma-separated line per scored record to a text file beside the strategy, named
    ''' after the strategy, block ID and direction. The header is written only when the file is new.
    ''' </summary>
    Private Sub LogScore(ByVal bLong As Boolean, ByVal oDP As INSDP, ByVal nRec As Integer, ByVal fNNScore As Single, ByVal fNNTarget As Single, ByVal fActualScore As Single, ByVal fActualTarget As Single, ByVal bIsVotedRec As Boolean)
        Dim sLogFile As String
        Dim sHeader As String
        Dim sData As String
        Dim oFile As IO.StreamWriter
        Dim bWriteHeader As Boolean

        sLogFile = System.IO.Path.GetDirectoryName(msStrategyPath) & "\" & System.IO.Path.GetFileNameWithoutExtension(msStrategyPath) & "_" & msUniqueID & IIf(bLong, "-L.txt", "-S.txt")
        sHeader = "Symbol, Date, NN Score, NN Target, Actual Score, Actual Target, Voted Rec"
        If Not (FileExists(sLogFile)) Then bWriteHeader = True
        oFile = New IO.StreamWriter(New IO.FileStream(sLogFile, IO.FileMode.Append, IO.FileAccess.Write, IO.FileShare.ReadWrite))
        ' CSng of a Boolean gives -1 for True and 0 for False, so voted records show -1 in the
        ' last column.
        sData = oDP.Symbol & ", " & oDP.ArrDate(nRec) & ", " & fNNScore & ", " & fNNTarget & ", " & fActualScore & ", " & fActualTarget & ", " & CSng(bIsVotedRec)
        oFile.AutoFlush = True
        If bWriteHeader Then
            oFile.WriteLine(sHeader)
        End If
        oFile.WriteLine(sData)
        oFile.Close()

    End Sub

    ''' <summary>
    ''' Picks the matrix for a direction: with global matrices the shared one, otherwise the first
    ''' matMatrix entry whose symbol equals this symbol (its commodity for type 6). Returns Nothing
    ''' when matrices are not loaded or no entry matches.
    ''' </summary>
    Private Function LoadLocalMatrix(ByVal bLong As Boolean, ByVal oSymbol As INSSymbol) As CMatrix
        Dim sSymbol As String
        Dim bRet As Boolean

#Region " Initialize Matrix Blocks "
        If moLongMatrix.Global Then
            If bLong Then
                Return moLongMatrix
            Else
                Return moShortMatrix
            End If
        Else
            If matMatrix Is Nothing Then
                Return Nothing
            End If

            Dim lCounter As Integer = 0
            ' Linear search; the first matching entry wins, and the symbol comparison is
            ' case-sensitive.
            Do While lCounter <= matMatrix.Length - 1

                bRet = True

                If bRet And Not moLongMatrix.Global Then
                    ' Does the matrix match this symbol?
                    sSymbol = oSymbol.Symbol
                    If oSymbol.SymbolType = 6 Then
                        sSymbol = oSymbol.GetString("Commodity")
                    End If
                    bRet = bRet And (sSymbol = matMatrix(lCounter).Symbol)
                End If

                If bRet Then
                    If bLong Then
                        Return matMatrix(lCounter).LongMatrix
                    Else
                        Return matMatrix(lCounter).ShortMatrix
                    End If
                End If

                lCounter += 1
            Loop
        End If

        Return Nothing
#End Region

    End Function

    ''' <summary>
    ''' Builds the training sample matrix for one direction: row 0 holds the target, rows 1..N the
    ''' direction's inputs, and each column one accepted record. asInfo holds symbol, signal date
    ''' and target date per column. Only voted records (or all when there are no votes) whose trade
    ''' ends inside the range are taken. Returns False when none is valid.
    ''' </summary>
    Private Function FormatData(ByVal bLong As Boolean, ByVal oDP As INSDP, ByVal oSymbol As INSSymbol, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal anVotedSig As Array, ByVal anVotedRec As Array, ByVal afData(,) As Single, ByVal abData(,) As Boolean, ByVal afTarget() As Single, ByVal anBarsInTrade() As Integer, ByRef afFormatData(,) As Single, ByRef abFormatData(,) As Boolean, ByRef asInfo(,) As String) As Boolean
        Dim lCounter As Integer
        Dim lSampleCounter As Integer
        Dim lInputCounter As Integer
        Dim lTempNumInputs As Integer
        Dim lNumInputs As Integer
        Dim bInvalidRecord As Boolean
        Dim bUseAllRecords As Boolean
        Dim sSymbol As String
        Dim nNumVotedRec As Integer

        ' No voted signal array means every record in range is a candidate.
        bUseAllRecords = (anVotedSig Is Nothing)

        'Setup long table if necessary.
        lTempNumInputs = mcolInputs.Count
        lNumInputs = CountInputs(mcolInputs, bLong)

        'Redim pointers.
        ReDim afFormatData(0 To lNumInputs, 0 To nStartRec + nNumRec)
        ' One spare column is allocated and the arrays are trimmed to the accepted count at the
        ' end.
        ReDim abFormatData(0 To lNumInputs, 0 To nStartRec + nNumRec)
        ReDim asInfo(0 To 2, 0 To nStartRec + nNumRec)

        sSymbol = oSymbol.Symbol
        If (oSymbol.SymbolType = 6) Then
            sSymbol = oSymbol.GetString("Commodity")
        End If

        'Process long records.
        For lCounter = nStartRec To nStartRec + nNumRec - 1

            'Make sure there are no missing values.
            If bUseAllRecords OrElse IsVotedRec(lCounter, anVotedSig, anVotedRec, bLong) Then
                ' A trade that would end beyond the last loaded record is skipped, so every target
                ' is complete.
                If lCounter + anBarsInTrade(lCounter) < nStartRec + nNumRec Then
                    ' The record is still written into the current column, but an invalid one does
                    ' not advance the column counter, so the next record overwrites it; records
                    ' 10, 11 and 12 with a NaN target at 11 yield two columns.
                    bInvalidRecord = Single.IsNaN(afTarget(lCounter)) Or afTarget(lCounter) <= Single.MinValue Or afTarget(lCounter) >= Single.MaxValue
                    ' The target is also stored in row 0 of the caller's input array.
                    afData(0, lCounter) = afTarget(lCounter)
                    afFormatData(0, nNumVotedRec) = afData(0, lCounter)
                    lInputCounter = 0
                    For lSampleCounter = 1 To lTempNumInputs
                        ' An input is kept unless it belongs only to the opposite direction, the
                        ' same selection PerformRescale makes with the type codes.
                        If CType(mcolInputs.Item(lSampleCounter), OSUtility.TypeInput).nSignal <> CInt(IIf(bLong, OSUtility.enuAISignalType.enuShort, OSUtility.enuAISignalType.enuLong)) Then
                            lInputCounter = lInputCounter + 1
                            afFormatData(lInputCounter, nNumVotedRec) = afData(lSampleCounter, lCounter)
                            abFormatData(lInputCounter, nNumVotedRec) = abData(lSampleCounter, lCounter)
                            If afData(lSampleCounter, lCounter) <= Single.MinValue Or afData(lSampleCounter, lCounter) >= Single.MaxValue Or Single.IsNaN(afData(lSampleCounter, lCounter)) Then
                                bInvalidRecord = True
                            End If
                        End If
                    Next lSampleCounter

                    ' Dates are formatted with DateFormatToUS before SaveDataToTable inlines them
                    ' in SQL.
                    asInfo(0, nNumVotedRec) = sSymbol                    'Update Symbol.
                    asInfo(1, nNumVotedRec) = DateFormatToUS(oDP.Date(lCounter))             'Update signal date.
                    asInfo(2, nNumVotedRec) = DateFormatToUS(oDP.Date(lCounter + anBarsInTrade(lCounter)))                                         'Update target date.

                    If Not bInvalidRecord Then nNumVotedRec = nNumVotedRec + 1

                End If
            End If

        Next

        'Discard extra records.
        If nNumVotedRec = 0 Then
            Return False
        Else
            ' ReDim Preserve can only change the last dimension, which is the record axis here.
            ReDim Preserve afFormatData(0 To lNumInputs, 0 To nNumVotedRec - 1)
            ReDim Preserve abFormatData(0 To lNumInputs, 0 To nNumVotedRec - 1)
            ReDim Preserve asInfo(0 To 2, 0 To nNumVotedRec - 1)
        End If

        Return True
    End Function

    ''' <summary>
    ''' Inserts each column of the formatted samples as one row of the direction's data table. Rec
    ''' numbers continue after the existing row count, so the count must be fresh: with 40 stored
    ''' long samples the new rows get 41, 42, and so on.
    ''' </summary>
    Private Sub SaveDataToTable(ByVal bLong As Boolean, ByVal afData(,) As Single, ByVal abData(,) As Boolean, ByVal asInfo(,) As String)
        Dim oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msStrategyPath)
        Dim sSQL As String
        Dim sFinalSQL As String
        Dim nStartRec As Integer
        Dim lCounter As Integer
        Dim lSQLCounter As Integer
        Dim nNumInputs As Integer
        Dim nNumRec As Integer
        Dim sTable As String

        'Setup the starting record.
        nStartRec = IIf(bLong, mnLongSamples, mnShortSamples)

        'Record Data.
        sTable = msUniqueID & IIf(bLong, "_Data-L", "_Data-S")
        sSQL = "INSERT INTO [" & sTable & "]"
        ' The upper bound of the first dimension equals the input count, since row 0 is the
        ' target; the second bound is the last record index.
        nNumInputs = UBound(afData, 1)
        nNumRec = UBound(afData, 2)
        sSQL = sSQL & " ([Rec], [Symbol], [Date], [TargetDate], [Target]"
        For lCounter = 1 To nNumInputs
            sSQL = sSQL & ", [Input" & lCounter & "]"
        Next
        For lCounter = 1 To nNumInputs
            sSQL = sSQL & ", [Condition" & lCounter & "]"
        Next
        sSQL = sSQL & ", [Use]"
        ' The opening quote puts Rec in quotes along with symbol and dates.
        sSQL = sSQL & ") VALUES ('"

        oConn.Open()

        For lSQLCounter = 0 To nNumRec
            sFinalSQL = sSQL & (nStartRec + lSQLCounter + 1) & _
                        "', '" & SQLFixup(asInfo(0, lSQLCounter)) & _
                        "', '" & SQLFixup(asInfo(1, lSQLCounter)) & _
                        "', '" & SQLFixup(asInfo(2, lSQLCounter)) & _
                        "'"
            ' Starts at row 0, so the Target column gets the target and Input1..N follow in order.
            For lCounter = 0 To nNumInputs
                sFinalSQL = sFinalSQL & ", " & NumericToUS(afData(lCounter, lSQLCounter))
            Next
            For lCounter = 1 To nNumInputs
                sFinalSQL = sFinalSQL & ", " & abData(lCounter, lSQLCounter)
            Next
            ' Every new sample starts with Use False.
            sFinalSQL = sFinalSQL & ", " & False
            sFinalSQL = sFinalSQL & ")"

            oConn.ExecuteNonQuery(sFinalSQL)
        Next

        oConn.Close()
        oConn.Dispose()
        oConn = Nothing

    End Sub

    ''' <summary>
    ''' A symbol type is allowed by its own authorization, or by the second authorization when the
    ''' block's security flag is set.
    ''' </summary>
    Private Function AnalysisAuthorized(ByVal nSymbolType As enuSymbolType) As Boolean
        Dim bRet As Boolean

        If goSecurity.AuthorizedARM4(nSymbolType) Then
            Return True
        Else
            If mbSecurityVBX3CB AndAlso goSecurity.AuthorizedVBX3CB() Then
                Return True
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Computes both score arrays and turns them into signals. When upstream orders exist, each
    ''' order is kept if FilterByOrder accepts it. Otherwise each bar is checked against the
    ''' cutoffs, for every bar when there are no upstream signals and only for voted bars when there
    ''' are. The result goes to SetVoteLine and SetOrders, and the probe outputs are filled for
    ''' oProbe's record.
    ''' </summary>
    Private Sub Score(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal tSettings As TypeAnalyzeSettings, ByVal oSignals As INSVotingSignals, ByVal nPeriodicity As enuPeriodicity, ByVal oSymbol As INSSymbol, ByRef nSignalProbe As enuSignals, ByRef nScoreProbe As Integer, ByRef fPrediction As Single, ByRef oProbe As CAIProbe, ByRef anScoreLong() As Short, ByRef anScoreShort() As Short)
        Dim lCounter As Integer
        Dim anResultSig() As Integer
        Dim anResultRec() As Integer
        Dim afData(,) As Single
        Dim abData(,) As Boolean
        Dim afPredictionLong() As Single
        Dim afPredictionShort() As Single
        Dim afSignalsLong() As Integer
        Dim afSignalsShort() As Integer
        Dim lSignalCounterLong As Integer
        Dim aoProbeLong() As CAIProbe
        Dim aoProbeShort() As CAIProbe
        Dim oStrategy() As COrderStrategy
        Dim oStrategySave() As COrderStrategy = Nothing
        Dim lStrategyCounter As Integer
        Dim bLong As Boolean
        Dim bShort As Boolean
        Dim bProbeRecLong As Boolean

        ' Both arrays are reallocated first, so even an unauthorized run returns all-zero scores.
        ReDim anScoreLong(0 To nStartRec + nNumRec - 1)
        ReDim anScoreShort(0 To nStartRec + nNumRec - 1)

        ReDim afPredictionLong(0 To nStartRec + nNumRec - 1)
        ReDim afPredictionShort(0 To nStartRec + nNumRec - 1)

        ' Without authorization the vote line is cleared, so no signals pass from this block.
        If Not AnalysisAuthorized(oDP.SymbolType) Then
            If Not oSignals Is Nothing Then
                oSignals.SetVoteLine(nPeriodicity, oDP.Compression, oDP.NumRec, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            End If
            Exit Sub
        End If

        Dim bNoSignals As Boolean
        ' No signals object, or one with no child signals, means this block generates entries on
        ' its own.
        If oSignals Is Nothing Then
            bNoSignals = True
        Else
            bNoSignals = (oSignals.NumChildSignals <= 0)
            oSignals.VotedSignals(nPeriodicity, oDP.Compression, anResultSig, anResultRec, Nothing, Nothing, Nothing)
            oSignals.GetOrders(nPeriodicity, oDP.Compression, oStrategy)
        End If

        Dim bLongMatrixExists As Boolean = (moLongMatrix.TrainFor <> CMatrix.enuTrainFor.enuTrainForShort)
        Dim bShortMatrixExists As Boolean = (moLongMatrix.TrainFor <> CMatrix.enuTrainFor.enuTrainForLong)

        ' Upstream signals that produced no voted records mean there is nothing to filter.
        If (Not bNoSignals) And (anResultRec Is Nothing) Then Exit Sub
        'Upload the data.
        UploadData(mcolInputs, msStrategyPath, oDP, nStartRec, nNumRec, msVBARootName & "Input", afData, abData, enuAIType.eConditionalLearning, False, mcolTimeframes)

#Region " Analyze "
        If bLongMatrixExists Then
            'Assign long score.
            If Not afData Is Nothing Then
                AssignScore(True, oDP, nStartRec, nNumRec, anResultSig, anResultRec, anScoreLong, afPredictionLong, afData, abData, oSymbol, oSignals, tSettings)
            End If
        End If

        If bShortMatrixExists Then
            'Assign short score.
            If Not afData Is Nothing Then
                AssignScore(False, oDP, nStartRec, nNumRec, anResultSig, anResultRec, anScoreShort, afPredictionShort, afData, abData, oSymbol, oSignals, tSettings)
            End If
        End If


        'Filter application and analyze columns are generated.

        If Not oStrategy Is Nothing Then
            'Generate trades.
            For Each oStrat As COrderStrategy In oStrategy
                ' Accepted orders add an entry signal plus execution lines at entry and signal
                ' exit, and at the actual exit when it differs from the signal exit.
                If FilterByOrder(oStrat, afPredictionLong, anScoreLong, afPredictionShort, anScoreShort, mbTargetCutoff, mfLongCutOff, mfShortCutoff) Then
                    AddSignal(oStrat.nSigEntryRec, oStrat.bLong, afSignalsLong, afSignalsShort, lSignalCounterLong)

                    'Execution lines.
                    AddSignalFromOrder(anResultRec, anResultSig, oStrat.nEntryRec, oStrat.nEntryExecution, afSignalsLong, afSignalsShort, lSignalCounterLong)
                    AddSignalFromOrder(anResultRec, anResultSig, oStrat.nSigExitRec, oStrat.nExitExecution, afSignalsLong, afSignalsShort, lSignalCounterLong)
                    If oStrat.nSigExitRec <> oStrat.nExitRec Then
                        AddSignalFromOrder(anResultRec, anResultSig, oStrat.nExitRec, oStrat.nExitExecution, afSignalsLong, afSignalsShort, lSignalCounterLong)
                    End If

                    'Additional order information.
                    ReDim Preserve oStrategySave(lStrategyCounter)
                    ' Each accepted order is saved with its entry-bar score in nADV, so the vote
                    ' line carries this block's score for it.
                    oStrategySave(lStrategyCounter) = oStrat
                    If oStrat.bLong Then
                        oStrategySave(lStrategyCounter).nADV = anScoreLong(oStrat.nSigEntryRec)
                    Else
                        oStrategySave(lStrategyCounter).nADV = anScoreShort(oStrat.nSigEntryRec)
                    End If
                    lStrategyCounter = lStrategyCounter + 1

                    ' Reaching the probe record stops the loop, so orders and signals after it are
                    ' not produced in a probe run.
                    If Not oProbe Is Nothing Then
                        If oProbe.Rec = oStrat.nSigEntryRec Then
                            bProbeRecLong = oStrat.bLong
                            Exit For
                        End If
                    End If

                End If

            Next oStrat
        Else

            For lCounter = nStartRec To nStartRec + nNumRec - 1
                'generate view the voted orders
                If bNoSignals Then
                    ' In raw mode the raw prediction is compared with the cutoff, otherwise the
                    ' clamped Short score.
                    bLong = bLongMatrixExists AndAlso CSng(IIf(mbTargetCutoff, afPredictionLong(lCounter), anScoreLong(lCounter))) >= mfLongCutOff
                    bShort = bShortMatrixExists AndAlso CSng(IIf(mbTargetCutoff, afPredictionShort(lCounter), anScoreShort(lCounter))) >= mfShortCutoff
                    ' Long wins when both pass and its value is at least the short one: with
                    ' cutoffs of 60, long 70 and short 65 give long, and long 50 with short 65
                    ' give short.
                    If bLong AndAlso (Not bShort OrElse IIf(mbTargetCutoff, afPredictionLong(lCounter) >= afPredictionShort(lCounter), anScoreLong(lCounter) >= anScoreShort(lCounter))) Then
                        AddSignal(lCounter, True, afSignalsLong, afSignalsShort, lSignalCounterLong)
                        If Not oProbe Is Nothing Then
                            If oProbe.Rec = lCounter Then
                                bProbeRecLong = True
                                Exit For
                            End If
                        End If
                    ElseIf bShort Then
                        AddSignal(lCounter, False, afSignalsLong, afSignalsShort, lSignalCounterLong)
                        If Not oProbe Is Nothing Then
                            If oProbe.Rec = lCounter Then
                                Exit For
                            End If
                        End If
                    End If
                Else
                    ' With upstream votes a bar is only judged in the direction it was voted, and
                    ' a long vote on a bar means its short vote is not checked.
                    If IsVotedRec(lCounter, anResultSig, anResultRec, True) Then
                        'Long signals.
                        If bLongMatrixExists AndAlso CSng(IIf(mbTargetCutoff, afPredictionLong(lCounter), anScoreLong(lCounter))) >= mfLongCutOff Then
                            AddSignal(lCounter, True, afSignalsLong, afSignalsShort, lSignalCounterLong)
                            If Not oProbe Is Nothing Then
                                If oProbe.Rec = lCounter Then
                                    bProbeRecLong = True
                                    Exit For
                                End If
                            End If
                        End If
                    ElseIf IsVotedRec(lCounter, anResultSig, anResultRec, False) Then
                        'Short signals.
                        If bShortMatrixExists AndAlso CSng(IIf(mbTargetCutoff, afPredictionShort(lCounter), anScoreShort(lCounter))) >= mfShortCutoff Then
                            AddSignal(lCounter, False, afSignalsLong, afSignalsShort, lSignalCounterLong)
                            If Not oProbe Is Nothing Then
                                If oProbe.Rec = lCounter Then
                                    Exit For
                                End If
                            End If
                        End If
                    End If
                End If
            Next lCounter
        End If

        'Set the vote line.
        If Not oSignals Is Nothing Then
            If afSignalsShort Is Nothing Then
                oSignals.SetVoteLine(nPeriodicity, oDP.Compression, oDP.NumRec, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Else
                ' The short signal array's length is passed as the signal count along with both
                ' score arrays.
                oSignals.SetVoteLine(nPeriodicity, oDP.Compression, oDP.NumRec, afSignalsShort.Length, afSignalsLong, afSignalsShort, Nothing, anScoreLong, anScoreShort)

                If Not oStrategySave Is Nothing Then
                    oSignals.SetOrders(nPeriodicity, oDP.Compression, oStrategySave.Length, oStrategySave)
                End If

                If Not oProbe Is Nothing Then
                    ' Probe outputs are filled only when the probe record actually produced a
                    ' signal in the direction found above.
                    If IsVotedRec(oProbe.Rec, afSignalsLong, afSignalsShort, bProbeRecLong) Then
                        oProbe.LongSig = bProbeRecLong

                        nSignalProbe = IIf(oProbe.LongSig, enuSignals.enuSignalsLong, enuSignals.enuSignalsShort)

                        If bLongMatrixExists AndAlso oProbe.LongSig Then
                            oProbe = aoProbeLong(oProbe.Rec)
                            fPrediction = afPredictionLong(oProbe.Rec)
                            nScoreProbe = anScoreLong.GetValue(oProbe.Rec)
                        Else
                            If bShortMatrixExists Then
                                oProbe = aoProbeShort(oProbe.Rec)
                                fPrediction = afPredictionShort(oProbe.Rec)
                                nScoreProbe = anScoreShort.GetValue(oProbe.Rec)
                            End If
                        End If
                    End If
                End If
            End If
        End If
#End Region

    End Sub

    ''' <summary>
    ''' Collects training samples for one series: works out the training window, gets the voted
    ''' signals and their scores, uploads the inputs for that window, then for each enabled
    ''' direction computes the targets, formats the samples and inserts them. oSignals must be set,
    ''' since its voted signals are read unconditionally.
    ''' </summary>
    Private Sub CollectData(ByVal oDP As COTDPBase, ByVal oSymbol As INSSymbol, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal tSettings As TypeAnalyzeSettings, ByVal oSignals As INSVotingSignals, ByVal oResult As CVotingResultBase)
        Dim anSignalRec() As Integer
        Dim anVotedRec() As Integer
        Dim anLongScore() As Short
        Dim anShortScore() As Short
        Dim afDataLong(,) As Single
        Dim abDataLong(,) As Boolean
        Dim afFormatLong() As Single
        Dim afFormatShort() As Single
        Dim anBarsInTradeLong() As Integer
        Dim anBarsInTradeShort() As Integer
        Dim afFormatData(,) As Single
        Dim abFormatData(,) As Boolean
        Dim asInfo(,) As String
        Dim nStartRec As Integer
        Dim nEndRec As Integer

        'Get the range of records that we're using for training.
        GetTrainingPeriod(moLongMatrix.LastDate, moLongMatrix.BarsPriorTo, moLongMatrix.BackTest, oDP, lStartRec, lNumRec, tSettings, moLongMatrix.WarmUp, nStartRec, nEndRec)
        oSignals.VotedSignals(oDP.Periodicity, oDP.Compression, anSignalRec, anVotedRec, Nothing, anLongScore, anShortScore)

        ' When the upload fails nothing is computed or saved for this series.
        If UploadData(mcolInputs, msStrategyPath, oDP, nStartRec, nEndRec, msVBARootName & "Input", afDataLong, abDataLong, enuAIType.eConditionalLearning, False, mcolTimeframes) Then

            ' Long samples are collected unless training is for short only, and short samples
            ' unless it is for long only.
            If (moLongMatrix.TrainFor <> CMatrix.enuTrainFor.enuTrainForShort) Then
                CalculateTarget(True, oDP, oSymbol, nStartRec, nEndRec, afFormatLong, anBarsInTradeLong, tSettings, oResult, anLongScore, anShortScore)
                If FormatData(True, oDP, oSymbol, nStartRec, nEndRec, anSignalRec, anVotedRec, afDataLong, abDataLong, afFormatLong, anBarsInTradeLong, afFormatData, abFormatData, asInfo) Then
                    SaveDataToTable(True, afFormatData, abFormatData, asInfo)
                End If
            End If
            If (moLongMatrix.TrainFor <> CMatrix.enuTrainFor.enuTrainForLong) Then
                CalculateTarget(False, oDP, oSymbol, nStartRec, nEndRec, afFormatShort, anBarsInTradeShort, tSettings, oResult, anLongScore, anShortScore)
                If FormatData(False, oDP, oSymbol, nStartRec, nEndRec, anSignalRec, anVotedRec, afDataLong, abDataLong, afFormatShort, anBarsInTradeShort, afFormatData, abFormatData, asInfo) Then
                    SaveDataToTable(False, afFormatData, abFormatData, asInfo)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Computes, for each record 0..nEndRec, the target the trained data would have had and its
    ''' score on the matrix's scale, so the probe and log can show actual values beside predictions.
    ''' Stops are rebuilt from the ini first so the targets use stored exit rules. Records without a
    ''' matrix or with a NaN target keep 0.
    ''' </summary>
    Private Sub CalculateActualScore(ByVal oDP As INSDP, ByVal nEndRec As Integer, ByVal oSymbol As INSSymbol, ByVal tSettings As TypeAnalyzeSettings, ByVal oResult As CVotingResultBase, ByVal bLong As Boolean, ByVal anScore() As Short, ByRef afActualValue() As Single, ByRef afActualScore() As Single)
        Dim afTarget(0 To nEndRec) As Single
        Dim oMatrix As CMatrix
        Dim lColsps(0 To nEndRec) As Integer
        Dim nCounter As Integer

        ReDim afActualValue(0 To nEndRec)
        ReDim afActualScore(0 To nEndRec)

        ' bOptimized is set on this method's copy of the settings before the trade targets are
        ' built.
        tSettings.bOptimized = True

        Dim oIni As New CIni(msStrategyPath, msUniqueID)
        InitStops(oIni, msStrategyPath, moTradePlans, moStops, moStopNBar, moStopNPP, mbTradePlan, True)
        oIni.Dispose()
        For nCounter = 0 To nEndRec
            oMatrix = LoadLocalMatrix(bLong, oSymbol)
            If Not oMatrix Is Nothing Then
                CalculateTargetPerRecord(bLong, oDP, oSymbol, nCounter, lColsps, afActualValue, tSettings, oResult, anScore, anScore)
                If Not Single.IsNaN(afActualValue(nCounter)) Then
                    afActualScore(nCounter) = oMatrix.RescaleScore(afActualValue(nCounter))
                End If
            End If
        Next nCounter

    End Sub

    Public Sub DoAssistant(ByVal oDP As INSDP, ByVal oResult As CVotingResultBase)
        Dim sNativeInfo As String = String.Empty

        Try

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the probe window for one record: checks the record index and that a trained matrix
    ''' exists, scores the series with a probe on that record, marks which inputs are Boolean,
    ''' computes actual values and opens the form for the chosen direction.
    ''' </summary>
    Private Sub DoVoteProbe(ByVal oDP As CNSDPBase, ByVal oSignals As CVotingSignalsBase, ByVal nRec As Integer, ByVal oSymbol As INSSymbol, ByVal oResult As CVotingResultBase)
        Dim oFrmVp As frmBlockConsensusProbe
        Dim bLongMatrixExists As Boolean
        Dim bShortMatrixExists As Boolean
        Dim sNumberOfInputs As String
        Dim n As Integer
        Dim nScore As Integer
        Dim lCounter As Integer
        Dim sNetInfo As String
        Dim nSignal As enuSignals
        Dim oProbe As CAIProbe
        Dim fScore As Single
        Dim afActualValue() As Single
        Dim afActualScore() As Single
        Dim oInput As OSUtility.TypeInput
        Dim tSettings As TypeAnalyzeSettings
        Dim anSigLong() As Short
        Dim anSigShort() As Short
        Dim anSigRecLong() As Integer
        Dim anSigRecShort() As Integer
        Dim sSignal As String

        ' Records outside 0..NumRec - 1 are ignored.
        If (nRec > oDP.NumRec - 1) OrElse (nRec < 0) Then Exit Sub


        Dim oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msStrategyPath)

        oConn.Open()
        moLongMatrix.CheckMatrixExistance(oConn, msUniqueID, bLongMatrixExists, bShortMatrixExists)
        oConn.Close()
        oConn.Dispose()
        If Not bLongMatrixExists And Not bShortMatrixExists Then
            MsgBox(TL("No trained matrix!"), MsgBoxStyle.Exclamation, TL("Consensus Probe"))
            Exit Sub
        End If

        oProbe = New CAIProbe
        oProbe.Rec = nRec

        'Score and fill in the prediction.
        Score(oDP, 0, oDP.NumRec, Nothing, oSignals, oDP.Periodicity, oSymbol, nSignal, nScore, fScore, oProbe, anSigLong, anSigShort)
        ' The direction comes from the signal Score reported for the probe record; anything other
        ' than long is shown as short.
        oProbe.LongSig = IIf(nSignal = enuSignals.enuSignalsLong, True, False)

        'Fill in the input information.
        If oProbe.AIResults.Count Then
            ' lCounter counts only the inputs that apply to the probe direction, matching the
            ' order of the probe's results.
            For n = 0 To mcolInputs.Count - 1
                oInput = mcolInputs.Item(n + 1)
                If (oProbe.LongSig And (oInput.nSignal <> OSUtility.enuAISignalType.enuShort)) _
                        Or (Not oProbe.LongSig And (oInput.nSignal <> OSUtility.enuAISignalType.enuLong)) Then
                    If oInput.nType = OSUtility.enuAIMeasurementType.enuBoolean Then
                        oProbe.AIResults.Item(lCounter).BoolOperator = True
                    Else
                        oProbe.AIResults.Item(lCounter).BoolOperator = False
                    End If
                    lCounter = lCounter + 1
                End If
            Next n

            'Get Actual values and actual scores.
            oSignals.VotedSignals(oDP.Periodicity, oDP.Compression, anSigRecLong, anSigRecShort, Nothing, anSigLong, anSigShort)

            If nSignal = enuSignals.enuSignalsLong Then

                CalculateActualScore(oDP, nRec, oSymbol, tSettings, oResult, True, anSigLong, afActualValue, afActualScore)
                If LoadLocalMatrix(True, oSymbol) Is Nothing Then
                    MsgBox(TL("No trained matrix!"), MsgBoxStyle.Exclamation, TL("Consensus Probe"))
                    Exit Sub
                End If

                moLongMatrix.GetNetworkInfo(msStrategyPath, msUniqueID, oDP.Symbol, sNetInfo, sNumberOfInputs)
                moLongMatrix.Path = msStrategyPath
                oFrmVp = New frmBlockConsensusProbe(nSignal, nScore, mcolInputs, sNetInfo, mnTargetType, moStopNBar, moStopNPP, oProbe, fScore, afActualValue(nRec), CInt(afActualScore(nRec)), moLongMatrix, msUniqueID)
            Else

                CalculateActualScore(oDP, nRec, oSymbol, tSettings, oResult, False, anSigShort, afActualValue, afActualScore)

                If LoadLocalMatrix(False, oSymbol) Is Nothing Then
                    MsgBox(TL("No trained matrix!"), MsgBoxStyle.Exclamation, TL("Consensus Probe"))
                    Exit Sub
                End If

                moShortMatrix.GetNetworkInfo(msStrategyPath, msUniqueID, oDP.Symbol, sSignal, sNetInfo)
                moShortMatrix.Path = msStrategyPath
                oFrmVp = New frmBlockConsensusProbe(nSignal, nScore, mcolInputs, sNetInfo, mnTargetType, moStopNBar, moStopNPP, oProbe, fScore, afActualValue(nRec), CInt(afActualScore(nRec)), moShortMatrix, msUniqueID)
            End If

            'Show probe form.
            oFrmVp.ShowDialog()
            oFrmVp.Dispose()
        End If

    End Sub

    ''' <summary>
    ''' Brings an older strategy up to the current layout. UpdateVersion runs first, then the first
    ''' four characters of the stored version are read as a year. A non-numeric or earlier year gets
    ''' the stats conversion and the "2011 R2I" mark, and a "2011 R2I" file is then converted
    ''' further to "2011 R3G". The steps chain, so a very old file passes through both in one call.
    ''' </summary>
    Private Sub CheckVersion(ByVal oIni As CIni, ByVal oConn As CADOConnection)
        Dim sDBVersion As String
        Dim sMajorVersion As String

        'Load all updates.
        UpdateVersion(oIni)

        'Get the version of the strategy.
        sDBVersion = oIni.LoadData("General", "StrategyVersion", "")
        sMajorVersion = sDBVersion.Substring(0, 4)

        'Do conversions.
        If Not IsNumeric(sMajorVersion) OrElse CInt(sMajorVersion) < 2011 Then
            ' The version is saved after each step, so an interrupted upgrade resumes from the
            ' last completed step on the next load.
            ConvertFrom2005R1to2011R2I(oConn)
            sDBVersion = "2011 R2I"
            oIni.SaveData("General", "StrategyVersion", sDBVersion)
        End If

        ' Case-insensitive comparison, so a stored "2011 r2i" also triggers the conversion.
        If String.Compare(sDBVersion, "2011 R2I", True) = 0 Then
            modAIUtils.ConvertTo2011R3G(oConn, msUniqueID & INPUTS_TABLE)
            sDBVersion = "2011 R3G"
            oIni.SaveData("General", "StrategyVersion", sDBVersion)
        End If

    End Sub

    ''' <summary>
    ''' Adds a Median column, set to 0 on every row, to each stats table that lacks one, long side
    ''' then short side. Tables are probed as _Stats1, _Stats2, and so on until the first missing
    ''' number, so a gap in the numbering leaves later tables unconverted.
    ''' </summary>
    Private Sub ConvertFrom2005R1to2011R2I(ByVal oConn As CADOConnection)
        Dim sTable As String
        Dim nIndex As Integer
        Dim bTableExists As Boolean

        'Expand stat tables.
        Do
            nIndex += 1
            sTable = msUniqueID & "_Stats" & nIndex & "-L"
            bTableExists = oConn.TableExists(sTable)
            If bTableExists Then
                ' Tables that already have Median are left unchanged, so running the conversion
                ' twice is harmless.
                If Not oConn.FieldExists(sTable, "Median") Then
                    oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [Median] FLOAT NOT NULL")
                    oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [Median] = 0")
                End If
            End If
        Loop While bTableExists
        ' The counter restarts at 0 so the short-side scan starts again at _Stats1-S.
        nIndex = 0
        Do
            nIndex += 1
            sTable = msUniqueID & "_Stats" & nIndex & "-S"
            bTableExists = oConn.TableExists(sTable)
            If bTableExists Then
                If Not oConn.FieldExists(sTable, "Median") Then
                    oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [Median] FLOAT NOT NULL")
                    oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [Median] = 0")
                End If
            End If
        Loop While bTableExists

    End Sub

#End Region

    Public Enum enuClusterMethod As Integer
        enuAverage = 0
        enuMinimum = 1
        enuMaximum = 2
    End Enum

    Private Enum enuMAType As Integer
        enuExponential = 0
        enuSimple = 1
        enuTriangular = 2
        enuWeighted = 3
    End Enum

End Class
