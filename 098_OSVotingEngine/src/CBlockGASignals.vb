' Keeps the settings, input genes, data filters and trained tables of a strategy block whose votes
' come from a genetic algorithm, and reports its name, status text and training mode to the
' engine. LoadSettings is the main entry point. It records the paths and opens the strategy
' database, using its own Jet connection unless one is passed. It then makes sure the tables exist
' and are valid, loads the inputs, applies the ini settings, and has the GA check its tables and
' load its rules. The GA object is shared by most members: loading sets its Path and Name, and
' Description, Trainable and serialization query it for grids and knowledge bases. Serialization
' writes the parameter tables, the GA and the current ini settings, plus each side's trained
' tables only when that side has a grid; the deserializing constructor reads the same keys back,
' relinks the tables and reapplies the settings.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports EldeLin
Imports OSUtility
Imports OSGeneticAlgorithmSolver
Imports System.IO
Imports System.Runtime.InteropServices
Imports dao
Imports System.Data.OleDb
Imports OSVBA
Imports OSReporting
Imports OSDataStoreAPI
Imports OSIndicators.CStatistics

<Serializable()> _
Partial Public Class CBlockGASignals
    Inherits CStrategyBlockBase
    Implements ISerializable, IDisposable

#Region " Members "

    Private Const GENES_TABLE As String = "_GAGenes"
    Private Const FILTERS_TABLE As String = "_DataFilters"

    Private Const SYSTEMPARAMS_TABLE As String = "_SystemParams"
    Private Const FILTERSPARAMS_TABLE As String = "_FilterParams"

    Private msStrategyPath As String
    Private msStrategyName As String
    Private msStrategyPassword As String
    Private msProfilePath As String
    Private msResultsPath As String
    Private msVBARootName As String

    ''' <summary>
    ''' Holds TypeInput items read by index from 1 upward; Description and LoadSettings count its
    ''' long and short inputs, and a Nothing or empty collection makes Description report the block
    ''' as not configured.
    ''' </summary>
    Private mcolGenes As Collection  'input collection
    Private mcolDataFilters As Collection  'filter collection

    Private moStops As CBlockStops
    Private moTradePlans As CBlockTradePlans

    ''' <summary>
    ''' Only consulted by Description when neither stop is enabled, so the N-Bar and next pivot
    ''' point stops take precedence over the trade plan.
    ''' </summary>
    Private mbTradePlan As Boolean
    Private msVBATargetLong As String
    Private msVBATargetShort As String

    Private msDataFilterLong As String
    Private msDataFilterShort As String
    Private msDataFilterLongSymbol As String
    Private msDataFilterShortSymbol As String
    Private mnDataFilterLongTimeframe As Integer
    Private mnDataFilterShortTimeframe As Integer
    Private mbDataFilterLongTFDynamic As Boolean
    Private mbDataFilterShortTFDynamic As Boolean

    Private mnTrainBarsCount As Integer
    Private mdTrainDateStart As Date
    Private mdTrainDateEnd As Date
    Private mnLongSamples As Integer
    Private mnShortSamples As Integer

    Private mnTrainPeriodicity As enuPeriodicity
    Private mnTrainCompression As Short

    Private mnCannedSetting As enuCannedAccuracy
    Private matCannedSettings() As CGeneticAlgorithm.TypeGALookup

    Private mtSymbolFilter As TypeSymbolFilter

    Private mdtSystemParams As DataTable
    Private mdtGAGenes As DataTable
    Private mdtFiltersParams As DataTable
    Private mdtFilters As DataTable  'table for holding the symbol/group selections for data filters

    Private mdsData As DataSet
    Private mdsFiltersData As DataSet

    Private mdtGridL, mdtGridS As DataTable
    Private mdtInfoL, mdtInfoS As DataTable
    'rules tables are held per symbol
    Private madtRulesL() As DataTable
    Private madtRulesS() As DataTable
    Private mdtStatsL, mdtStatsS As DataTable
    Private mdtDisabledGenesL, mdtDisabledGenesS As DataTable
    Private mdtSymbols As DataTable
    Private mdtGroups As DataTable

    ''' <summary>
    ''' Read by Trainable: while the GA is in rerun mode, an existing knowledge base leads to
    ''' resumed training only once this is True.
    ''' </summary>
    Private mbDataCollectionComplete As Boolean

    ''' <summary>
    ''' Description reads Enabled on the N-Bar stop directly for a configured block, so these stops
    ''' must be set before it runs.
    ''' </summary>
    Private moStopNBar As CStopBase
    Private moStopNPP As CStopBase

    Private moGeneticAlgorithm As CGeneticAlgorithm
    Private matGA() As CDynamicGA
    Private mdSelectedDate As Date
    ''' <summary>
    ''' Integer arrays of rule values cached per string key for each side; LoadSettings replaces
    ''' both with empty dictionaries, so cached values never survive a reload.
    ''' </summary>
    Private mcolLongGARulesValues, mcolShortGARulesValues As Dictionary(Of String, Integer())
    ''' <summary>
    ''' Date per key alongside the rule value caches, and emptied at the same points.
    ''' </summary>
    Private mcolGARulesLastDate As Dictionary(Of String, Date)

    Private mnStatistic As Integer
    Private mnCalculation As Integer

    'AIProbe
    Private moGAProbe As CAIProbe
    ''' <summary>
    ''' Set only in LoadSettings; each is True when the decrypted Security entry of the ini matches
    ''' its fixed code exactly, case included.
    ''' </summary>
    Private mbSecurityARMStocksLiquid As Boolean
    Private mbSecurityARMStocksRTM As Boolean

    ''' <summary>
    ''' Starts empty in the constructor; LoadSettings hands the ini to LoadUserDataFilters near its
    ''' end.
    ''' </summary>
    Private mcolUserDataFilters As HashSet(Of String)
#End Region

#Region " Serialization "

    ''' <summary>
    ''' A new block has its GA, the four canned accuracy settings (custom, low, medium, high) that
    ''' ApplySettings reads, empty rule caches and no user data filters. LoadSettings reads the
    ''' inputs and settings from the strategy.
    ''' </summary>
    Public Sub New()
        ' The deserializing constructor runs this first through Me.New(), so the dictionaries and
        ' the filter set exist before any stored value is read.
        moGeneticAlgorithm = New CGeneticAlgorithm
        ReDim matCannedSettings(3)

        mcolLongGARulesValues = New Dictionary(Of String, Integer())
        mcolShortGARulesValues = New Dictionary(Of String, Integer())
        mcolGARulesLastDate = New Dictionary(Of String, Date)
        mcolUserDataFilters = New HashSet(Of String)

        ' A new block stays dirty until LoadSettings finishes without an exception and clears the
        ' flag.
        mbDirty = True
    End Sub

    ''' <summary>
    ''' Rebuilds a block from the values written by GetObjectData; each key read here must match a
    ''' key written there, and tables stored as Nothing because their side had no grid come back as
    ''' Nothing.
    ''' </summary>
    Protected Sub New(ByVal oData As SerializationInfo, ByVal oContext As StreamingContext)
        Me.New()

        'used when deserializing the object
        mbDirty = True  'load fresh settings when deserializing
        ' The settings date becomes the time of deserialization rather than a stored value.
        mdSettingsDate = Now

        mdtSystemParams = oData.GetValue("mdtSystemParams", GetType(DataTable))
        mdtGAGenes = oData.GetValue("mdtGAGenes", GetType(DataTable))
        ' Joins the genes table and the system parameters table on their Number columns into a
        ' DataSet named Parameters; the two filter tables are joined the same way below.
        mdsData = CADOConnection.ConnectTables("Parameters", mdtGAGenes, "Number", mdtSystemParams, "Number")

        mdtFiltersParams = oData.GetValue("mdtFiltersParams", GetType(DataTable))
        mdtFilters = oData.GetValue("mdtFilters", GetType(DataTable))
        mdsFiltersData = CADOConnection.ConnectTables("Parameters", mdtFilters, "Number", mdtFiltersParams, "Number")

        ' The stored GA replaces the one the parameterless constructor just created.
        moGeneticAlgorithm = oData.GetValue("moGeneticAlgorithm", GetType(CGeneticAlgorithm))

        mdtGridL = oData.GetValue("mdtGridL", GetType(DataTable))
        mdtGridS = oData.GetValue("mdtGridS", GetType(DataTable))
        mdtInfoL = oData.GetValue("mdtInfoL", GetType(DataTable))
        mdtInfoS = oData.GetValue("mdtInfoS", GetType(DataTable))
        madtRulesL = oData.GetValue("madtRulesL", GetType(DataTable()))
        madtRulesS = oData.GetValue("madtRulesS", GetType(DataTable()))
        mdtStatsL = oData.GetValue("mdtStatsL", GetType(DataTable))
        mdtStatsS = oData.GetValue("mdtStatsS", GetType(DataTable))
        mdtDisabledGenesL = oData.GetValue("mdtDisabledGenesL", GetType(DataTable))
        mdtDisabledGenesS = oData.GetValue("mdtDisabledGenesS", GetType(DataTable))
        mdtSymbols = oData.GetValue("mdtSymbols", GetType(DataTable))
        mdtGroups = oData.GetValue("mdtGroups", GetType(DataTable))

        Dim oIni As CIni = oData.GetValue("oIni", GetType(CIni))
        ' Settings are applied last, from the ini that GetObjectData filled through
        ' SaveINISettings, with the same True and False arguments LoadSettings passes.
        ApplySettings(oIni, True, False)
    End Sub

    ''' <summary>
    ''' Writes the parameter tables, the GA, the trained tables of each side that has a grid, and
    ''' the current settings as an ini object.
    ''' </summary>
    <Security.Permissions.SecurityPermission(Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)> _
    Protected Overloads Sub GetObjectData(ByVal oData As SerializationInfo, ByVal oContext As StreamingContext) Implements ISerializable.GetObjectData
        Dim oIni As New CIni

        oData.AddValue("mdtGAGenes", mdtGAGenes, GetType(DataTable))
        oData.AddValue("mdtSystemParams", mdtSystemParams, GetType(DataTable))
        oData.AddValue("mdtFilters", mdtFilters, GetType(DataTable))
        oData.AddValue("mdtFiltersParams", mdtFiltersParams, GetType(DataTable))
        oData.AddValue("moGeneticAlgorithm", moGeneticAlgorithm, GetType(CGeneticAlgorithm))

        Dim bGridL, bGridS As Boolean
        ' CheckKBs fills the long and short grid flags that decide below whether each side's
        ' trained tables are stored.
        moGeneticAlgorithm.CheckKBs(bGridL, bGridS, False)
        ' The member tables are refreshed from the GA before writing, so the stream holds its
        ' current tables rather than ones loaded earlier.
        moGeneticAlgorithm.GetDataTables(madtRulesL, madtRulesS, mdtInfoL, mdtInfoS, mdtGridL, mdtGridS, _
            mdtStatsL, mdtStatsS, mdtDisabledGenesL, mdtDisabledGenesS, mdtSymbols, mdtGroups)

        ' A side without a grid is stored as Nothing; IIf evaluates both branches, but only the
        ' chosen value is written.
        oData.AddValue("mdtGridL", IIf(bGridL, mdtGridL, Nothing), GetType(DataTable))
        oData.AddValue("madtRulesL", IIf(bGridL, madtRulesL, Nothing), GetType(DataTable))
        oData.AddValue("mdtInfoL", IIf(bGridL, mdtInfoL, Nothing), GetType(DataTable))
        oData.AddValue("mdtStatsL", IIf(bGridL, mdtStatsL, Nothing), GetType(DataTable))

        oData.AddValue("mdtDisabledGenesL", IIf(bGridL, mdtDisabledGenesL, Nothing), GetType(DataTable))
        oData.AddValue("mdtGridS", IIf(bGridS, mdtGridS, Nothing), GetType(DataTable))
        oData.AddValue("madtRulesS", IIf(bGridS, madtRulesS, Nothing), GetType(DataTable))
        oData.AddValue("mdtInfoS", IIf(bGridS, mdtInfoS, Nothing), GetType(DataTable))
        oData.AddValue("mdtStatsS", IIf(bGridS, mdtStatsS, Nothing), GetType(DataTable))
        oData.AddValue("mdtDisabledGenesS", IIf(bGridS, mdtDisabledGenesS, Nothing), GetType(DataTable))
        ' The symbols and groups tables follow the short-side flag, so they are written only when
        ' a short grid exists.
        oData.AddValue("mdtSymbols", IIf(bGridS, mdtSymbols, Nothing), GetType(DataTable))
        oData.AddValue("mdtGroups", IIf(bGridS, mdtGroups, Nothing), GetType(DataTable))

        ' Current settings go into a new ini object, which the deserializing constructor later
        ' passes to ApplySettings.
        SaveINISettings(oIni)

        oData.AddValue("oIni", oIni, GetType(CIni))
    End Sub
#End Region

#Region " Public Functions and Properties "

    ''' <summary>
    ''' Returns a fixed display name; the Try block with the native exception filter and LogError
    ''' follows the pattern used by most members here.
    ''' </summary>
    Public Overrides Function Name() As String
        Dim sNativeInfo As String = String.Empty
        Try
            'return display name for this block
            Return "GA Signals"
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Overrides Function Description() As String
        Dim sNativeInfo As String = String.Empty
        Dim sMsg As String

        Dim bGridL, bGridS As Boolean
        Dim bHasGrids As Boolean
        Try
            ' Without a path the GA is not queried, both flags stay False and the text starts with
            ' Not Trained.
            If moGeneticAlgorithm.Path Is Nothing = False Then
                moGeneticAlgorithm.CheckKBs(bGridL, bGridS, False)
                bHasGrids = (moGeneticAlgorithm.CheckGridTable(True) OrElse moGeneticAlgorithm.CheckGridTable(False))
            End If

            ' Trained needs both a grid table on either side and a grid flag from CheckKBs; for
            ' example, grid tables present but both flags False still gives Not Trained.
            sMsg = If(bHasGrids AndAlso (bGridL Or bGridS), "", "Not ") & "Trained" & vbCrLf

            If mcolGenes Is Nothing OrElse mcolGenes.Count = 0 Then
                sMsg &= "Not Configured"
            Else
                'ensure all settings are correct
                If moGeneticAlgorithm.ModifiedRulesExist() Then
                    sMsg = "Training Required!!!"
                Else
                    ' Example: five long and three short inputs with the N-Bar stop enabled give
                    ' Trained, then Genes:5L;3S, then N-Bar, on three lines.
                    Dim nLongInputCount As Integer = modMiningUtils.CountInputs(mcolGenes, True)
                    Dim nShortInputCount As Integer = modMiningUtils.CountInputs(mcolGenes, False)

                    sMsg &= "Genes:" & nLongInputCount & "L;"
                    sMsg &= nShortInputCount & "S" & vbCrLf

                    If moStopNBar.Enabled Then
                        sMsg &= "N-Bar"
                    ElseIf moStopNPP.Enabled Then
                        sMsg &= "Next Pivot Point"
                    ElseIf mbTradePlan Then
                        sMsg &= "Trade Plan"
                    Else
                        sMsg &= "Orders"
                    End If
                End If
            End If

            Return TL(sMsg)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Overrides Function LongDescription() As String
        Dim sNativeInfo As String = String.Empty
        Try
            LongDescription = "Generates signals using Genetic Algorithm technology"
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function
    ''' <summary>
    ''' Returns empty because the block takes its symbols from its data filters; SymbolEx gives the
    ''' gene symbols instead.
    ''' </summary>
    Public Overrides ReadOnly Property Symbol() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Symbol = ""  'ignore symbol since we have filters
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Builds a pipe-separated list of the distinct non-empty gene symbols in first-seen order;
    ''' genes A, blank, B, A give A|B. The array is only created with the first non-empty symbol, so
    ''' the sList test must run before IndexOf. Returns empty when there are no genes or none has a
    ''' symbol.
    ''' </summary>
    Friend ReadOnly Property SymbolEx() As String
        Get
            Dim i As Integer
            Dim oSymbol As TypeInput
            'get the symbol list
            Dim asSymbols() As String
            Dim sList As String = ""
            If mcolGenes Is Nothing Then
                Return ""
            Else
                For i = 1 To mcolGenes.Count
                    oSymbol = mcolGenes(i)
                    If oSymbol.sSymbol.Length > 0 Then
                        If sList.Length = 0 Then
                            ReDim asSymbols(0)
                            asSymbols(0) = oSymbol.sSymbol
                            sList = oSymbol.sSymbol
                        End If
                        If Array.IndexOf(asSymbols, oSymbol.sSymbol) = -1 Then
                            ' Grows the array by one slot and puts the new symbol in the last
                            ' slot, keeping it in step with sList.
                            ReDim Preserve asSymbols(asSymbols.Length)
                            asSymbols(asSymbols.Length - 1) = oSymbol.sSymbol
                            sList &= "|" & oSymbol.sSymbol
                        End If
                    End If
                Next i
                SymbolEx = sList
            End If
        End Get
    End Property

    Public ReadOnly Property RunFor() As CGeneticAlgorithm.enuRunFor
        'determines whether the algorithm should be run for the long side, the short side or both
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                RunFor = moGeneticAlgorithm.RunFor
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property Timeframe() As Integer
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                'this property can be overridden, so plugins can override where the data
                'is loaded from.
                Timeframe = 0  'ignore timeframe because we have filters
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property AcceptsMultipleConnections() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                AcceptsMultipleConnections = False
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property HasTracks() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                HasTracks = False
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property HasVote() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                HasVote = True
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property HasFilters() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                'this property can be overridden, so plugins can override where the data
                'is loaded from.
                HasFilters = False
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' With rerun off, a non-dynamic GA needs no training and a dynamic one uses TrainType; with
    ''' rerun on, an existing knowledge base plus finished data collection resumes training, and
    ''' otherwise TrainType decides.
    ''' </summary>
    Public Overrides ReadOnly Property Trainable() As enuAITrain
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                If moGeneticAlgorithm.ReRun = False Then
                    If moGeneticAlgorithm Is Nothing OrElse Not moGeneticAlgorithm.Dynamic Then
                        Return enuAITrain.enuAITrainNone
                    End If
                    'apply the genetic algorithm for the current date and apply the results to the model before generating the signal
                    Return TrainType()
                Else
                    Dim bGridInL, bGridInS, bKB As Boolean
                    moGeneticAlgorithm.CheckKBs(bGridInL, bGridInS, bKB)
                    If bKB And mbDataCollectionComplete Then Return enuAITrain.enuAITrainResumeTraining
                    Return TrainType()
                End If
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Passes no DAO database or OLE DB connection, so the other overload takes the path from
    ''' sStrategyPath and opens its own connection.
    ''' </summary>
    Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String)
        Dim sNativeInfo As String = String.Empty
        Try
            LoadSettings(sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, Nothing, Nothing)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub
    Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String, ByVal oDB As Database, ByVal oADOConn As OleDbConnection)
        Dim sNativeInfo As String = String.Empty
        Dim PLADO As CADOConnection = Nothing
        Try
            ' Because of Or, the path argument is used whenever either the database or the
            ' connection is missing; only with both does the strategy path come from the database
            ' name.
            If oDB Is Nothing Or oADOConn Is Nothing Then
                msStrategyPath = sStrategyPath
            Else : msStrategyPath = oDB.Name
            End If
            msStrategyName = Path.GetFileNameWithoutExtension(msStrategyPath)
            msProfilePath = sProfilePath
            msResultsPath = sResultsPath

            ' The rule caches are emptied on each load, so values cached for an earlier
            ' configuration cannot be reused.
            mcolLongGARulesValues = New Dictionary(Of String, Integer())
            mcolShortGARulesValues = New Dictionary(Of String, Integer())
            mcolGARulesLastDate = New Dictionary(Of String, Date)

            ' The script root name joins the strategy name and the block's unique ID with
            ' underscores, then passes through ScriptNameFix.
            msVBARootName = CIDE.ScriptNameFix(msStrategyName & "_" & msUniqueID & "_")

            ' The GA needs its path and name before CheckKBs, ValidateGATables and the other GA
            ' calls further down.
            moGeneticAlgorithm.Path = msStrategyPath
            moGeneticAlgorithm.Name = msUniqueID

            goProcess.ProcessMajor = TL("Loading: %1: %2", Path.GetFileNameWithoutExtension(msStrategyPath), msUniqueID)
            Dim oIni As New CIni(msStrategyPath, msUniqueID, sStrategyPassWord, oDB)

            'AIProbe check security code
            Dim key As String = oIni.LoadData("General", "Security", "")
            ' The Security entry is base64 text; it is decoded and decrypted, then compared
            ' case-sensitively with two fixed codes to set the two security flags.
            Dim strSecurityCode As String = modEncryptUtils.DecryptTripleDES(Convert.FromBase64String(key))
            mbSecurityARMStocksLiquid = (String.Compare(strSecurityCode, "SECURITY_CODE_LIQUID_PLACEHOLDER", False) = 0)
            mbSecurityARMStocksRTM = (String.Compare(strSecurityCode, "SECURITY_CODE_RTM_PLACEHOLDER", False) = 0)

            ' Without a supplied connection, a Jet OLE DB connection opens the strategy file in
            ' shared mode with the strategy password; otherwise the passed connection is wrapped.
            If oDB Is Nothing Or oADOConn Is Nothing Then
                PLADO = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msStrategyPath, sStrategyPassWord)
            Else
                PLADO = New CADOConnection(oADOConn)
            End If
            ' A wrapped connection may already be open, so Open is called only when it is closed.
            If PLADO.State = ConnectionState.Closed Then PLADO.Open()

            ' The version check, table creation and validation run before LoadInputs, so inputs
            ' are read only after these steps have run on the tables.
            CheckVersion(oIni, PLADO)
            CreateAllTables(PLADO, oIni)
            ValidateTables(PLADO)

            'reset accuracy
            modAIUtils.UpdateMeasurements(PLADO, msUniqueID, enuAIType.eGeneticAlgorithm, False)
            ' The second call repeats the update with the last argument True, so both values of
            ' that flag are covered.
            modAIUtils.UpdateMeasurements(PLADO, msUniqueID, enuAIType.eGeneticAlgorithm, True)

            ' Inputs load before ApplySettings, and both run while the connection is still open.
            LoadInputs(PLADO)
            ApplySettings(oIni, True, False)

            ' The connection is closed and set to Nothing here, so the Finally block disposes it
            ' only when an exception came first.
            PLADO.Close()
            PLADO.Dispose()
            PLADO = Nothing

            'reorder rules table if new inputs have been added/removed
            If Not moGeneticAlgorithm.Dynamic Then
                Dim bGridInL, bGridInS, bKB As Boolean
                moGeneticAlgorithm.CheckKBs(bGridInL, bGridInS, bKB)
                If bGridInL Then
                    ' Only the long rules table is reordered, and only when a long grid exists for
                    ' a non-dynamic GA.
                    modAIUtils.ReorderTable(Me.msUniqueID & "_Rules-L", 0, 0, Me.msStrategyPath, False)
                End If
            End If

            ' The GA checks its tables against the total gene count and the long and short input
            ' counts; mcolGenes must not be Nothing here, since Count is read directly.
            moGeneticAlgorithm.ValidateGATables(mcolGenes.Count, modMiningUtils.CountInputs(mcolGenes, True), modMiningUtils.CountInputs(mcolGenes, False))

            GetRules(Nothing)

            'load modified symbol IDs
            moGeneticAlgorithm.LoadSymbolAndGroupIDs()

            ' 1/1/1970 marks a missing entry: the first load stamps the current time and saves it,
            ' so later loads read that same date back.
            mdSettingsDate = oIni.LoadData("General", "SettingsDate", #1/1/1970#)
            If mdSettingsDate = #1/1/1970# Then
                mdSettingsDate = Now
                oIni.SaveData("General", "SettingsDate", mdSettingsDate)
            End If

            LoadUserDataFilters(oIni)

            oIni.Dispose()

            ' Reached only when every step above succeeds; after an exception the block stays
            ' dirty.
            mbDirty = False
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally
            ' Disposes the connection only when an exception skipped the normal close above.
            If PLADO IsNot Nothing Then PLADO.Dispose()
        End Try
    End Sub
#End Region

End Class
