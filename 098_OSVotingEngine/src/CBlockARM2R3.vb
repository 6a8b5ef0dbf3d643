' Filters voted trading signals through ARM2 Release 3 neural networks. For each voted signal bar
' it looks for an underlying system whose signal agrees. It then builds a knowledge-base key from
' price and pivot data, asks the network for good and bad hit counts, and keeps the signal only if
' the resulting percentage clears a cutoff. The first instance fills shared lists of installed
' networks, three knowledge bases and one network object that every instance reuses. Analyze and
' SetupVoteProbe both run DoAnalyze, which gathers tracks, picks a network via GetKBAndNetwork and
' calls AnalyzeDay per voted signal. The only persisted setting is a settings date, kept as ini
' data.
Imports OSUtility
Imports OSUtility.modDeclares
Imports OSUtility.modStatistics
Imports OSUtility.modSignals
Imports OSDataStoreApi.modDataUtils
Imports OSDataStoreApi.modLookup
Imports EldeLin
Imports EldeLin.modOTError
Imports System.Windows.Forms


<Serializable()> _
Public Class CBlockARM2R3
    Inherits CStrategyBlockBase
    Implements IDisposable, Runtime.Serialization.ISerializable


#Region " Public Members "

#End Region

#Region " Private Members "
    ''' <summary>
    ''' Minimum good-hit percentage (0 to 100) a voted signal must reach in AnalyzeDay to be kept,
    ''' unless the run is an optimization.
    ''' </summary>
    Private Const ADVISORCUTOFF As Short = 60
    ''' <summary>
    ''' Set once the first constructor has filled the shared fields below, so later instances skip
    ''' the directory scans and knowledge-base loads.
    ''' </summary>
    Private Shared mbInitialized As Boolean
    ''' <summary>
    ''' Upper-cased network names found under the Stocks folder, with the default network first;
    ''' handed to the settings control by InitUI.
    ''' </summary>
    Private Shared mcolStocks As ArrayList
    Private Shared mcolFutures As ArrayList
    Private Shared mcolFunds As ArrayList

    ''' <summary>
    ''' Bar tolerance passed to GetSignal in AnalyzeDay; it is set only through Tolerance and starts
    ''' at zero.
    ''' </summary>
    Private mnTolerance As Integer


    ''' <summary>
    ''' Each knowledge base stays Nothing when its ini file is missing at first construction, and
    ''' GetKBAndNetwork then hands Nothing to DoAnalyze.
    ''' </summary>
    Private Shared moStocksKB As CARM2KB
    Private Shared moFundsKB As CARM2KB
    Private Shared moFuturesKB As CARM2KB
    ''' <summary>
    ''' One network object shared by all instances; GetKBAndNetwork loads the long and short
    ''' networks into it, and DoAnalyze resets it before each run.
    ''' </summary>
    Private Shared moLastNetwork As CARM2R3

#End Region

#Region " Construction, Initialization, Loading, Saving, Termination "

#Region " Construct/Serialize/Terminate "

    ''' <summary>
    ''' The first block made sets up what all blocks share: the installed networks of each asset
    ''' class, the knowledge bases (their ARM2 Release 3 section) and the network object.
    ''' </summary>
    Public Sub New()
        Dim sNetworks As String

        ' Shared setup runs only once per process; each instance still marks itself dirty below.
        If Not mbInitialized Then
            sNetworks = UserAppPath() & "\ARM2Networks\"
            mcolStocks = New ArrayList
            mcolFutures = New ArrayList
            mcolFunds = New ArrayList
            LoadNetWorks(mcolStocks, sNetworks & "Stocks\", "Stocks")
            LoadNetWorks(mcolFutures, sNetworks & "Futures\", "Futures")
            LoadNetWorks(mcolFunds, sNetworks & "Funds\", "Funds")

            ' The knowledge-base file names come from the Release 2 block, so both releases read
            ' the same ini files.
            If FileExists(UserAppPath() & CBlockARM2R2.STOCKSKBFILE & ".ini") Then moStocksKB = New CARM2KB(UserAppPath() & CBlockARM2R2.STOCKSKBFILE & ".ini", "")
            If FileExists(UserAppPath() & CBlockARM2R2.FUNDSKBFILE & ".ini") Then moFundsKB = New CARM2KB(UserAppPath() & CBlockARM2R2.FUNDSKBFILE & ".ini", "")
            If FileExists(UserAppPath() & CBlockARM2R2.FUTURESKBFILE & ".ini") Then moFuturesKB = New CARM2KB(UserAppPath() & CBlockARM2R2.FUTURESKBFILE & ".ini", "")

            ' Created before mbInitialized is set so GetKBAndNetwork can always read NetWorkType
            ' on the shared object.
            moLastNetwork = New CARM2R3
            mbInitialized = True
        End If

        ' A new block has no saved settings yet, so the next SaveSettings stamps a fresh settings
        ' date.
        mbDirty = True
    End Sub

    ''' <summary>
    ''' Rebuilds a block from serialized data written by GetObjectData, reading the ini object
    ''' stored under the "oIni" key.
    ''' </summary>
    Protected Sub New(ByVal oData As Runtime.Serialization.SerializationInfo, ByVal oContext As System.Runtime.Serialization.StreamingContext)

        ' Calling the default constructor first ensures the shared networks and knowledge bases
        ' exist before settings are applied.
        Me.New()
        Dim oIni As OSUtility.CIni
        '   Retrieve settings into a stream
        '  try loading it from an ini
        oIni = oData.GetValue("oIni", GetType(OSUtility.CIni))
        ApplySettings(oIni)
        mbDirty = True  'since we used the legacy ini and not the new XML
        mdSettingsDate = Now


    End Sub

    ''' <summary>
    ''' Stores only what SaveINISettings writes, the settings date, inside a CIni under "oIni"; the
    ''' deserializing constructor reads the same key.
    ''' </summary>
    <Security.Permissions.SecurityPermission(Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)> _
    Protected Sub GetObjectData(ByVal oData As Runtime.Serialization.SerializationInfo, ByVal oContext As Runtime.Serialization.StreamingContext) Implements Runtime.Serialization.ISerializable.GetObjectData

        '' save settings to a stream
        Dim oIni As New OSUtility.CIni

        SaveINISettings(oIni)
        oData.AddValue("oIni", oIni, GetType(OSUtility.CIni))


    End Sub

#End Region

#Region " Accessors for Serialization "


    ''' <summary>
    ''' Feeds GetSignal in AnalyzeDay; it is not part of the saved ini settings.
    ''' </summary>
    Friend Property Tolerance() As Integer
        Get
            Return mnTolerance
        End Get
        Set(ByVal Value As Integer)
            mnTolerance = Value
        End Set
    End Property


#End Region

    Public Sub Dispose() Implements System.IDisposable.Dispose
        Dim strStack As String = String.Empty
        Try

            ' Disposes the shared network object held in moLastNetwork.
            moLastNetwork.Dispose()

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStack)
        End Try

    End Sub

#End Region

#Region " Documentation "

    Public Overrides Function Name() As String
        Dim strStack As String = String.Empty
        Try

            ' Short block name shown to the strategy engine.
            Name = "ARM2R3NN"

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStack)
        End Try

    End Function

    Public Overrides Function Description() As String
        Dim strStack As String = String.Empty
        Try

            Description = "ARM2 Release3 Neural Network"

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStack)
        End Try

    End Function

    Public Overrides Function LongDescription() As String
        Dim strStack As String = String.Empty
        Try

            LongDescription = "Filter signals using the ARM2 neural networks."

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStack)
        End Try

    End Function

    Public Overrides ReadOnly Property Symbol() As String
        Get
            Dim strStack As String = String.Empty
            Try

                ' The block is not tied to one symbol, so it reports an empty symbol.
                Symbol = ""

            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStack)
            End Try

        End Get

    End Property

    Public Overrides ReadOnly Property Timeframe() As Integer
        Get
            Dim strStack As String = String.Empty
            Try

                Timeframe = 0

            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStack)
            End Try

        End Get
    End Property

    Public Overrides ReadOnly Property AcceptsMultipleConnections() As Boolean
        Get
            Dim strStack As String = String.Empty
            Try

                ' Only one input connection is accepted.
                AcceptsMultipleConnections = False

            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStack)
            End Try

        End Get
    End Property

    Public Overrides ReadOnly Property HasTracks() As Boolean
        Get
            Dim strStack As String = String.Empty
            Try

                HasTracks = False

            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStack)
            End Try

        End Get
    End Property

    Public Overrides ReadOnly Property HasVote() As Boolean
        Get
            Dim strStack As String = String.Empty
            Try

                ' The block does not vote or draw tracks itself; HasFilters below is True because
                ' it filters the incoming vote line.
                HasVote = False

            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStack)
            End Try

        End Get
    End Property

    Public Overrides ReadOnly Property HasFilters() As Boolean
        Get
            Dim strStack As String = String.Empty
            Try

                HasFilters = True

            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStack)
            End Try

        End Get
    End Property

#End Region

#Region " Load/Save "

    Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String)
        'even though block settings are stored using ini for backwards compatibility,
        'we use the new XML system files to avoid collisions with other blocks.
        'However, since this block was originally storing settings in ini (strategies / portfolios,
        'we continue to use an ini here. If there are other blocks that only need settings
        'between system runs we then use msSettingsXML as the parent name in the xml file
        Dim strStack As String = String.Empty
        Try

            ' Forwards with no database or connection, so CIni works from the strategy path alone.
            LoadSettings(sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, Nothing, Nothing)

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStack)
        End Try

    End Sub
    Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String, ByVal oDB As DAO.Database, ByVal oADOConn As System.Data.OleDb.OleDbConnection)
        'even though block settings are stored using ini for backwards compatibility,
        'we use the new XML system files to avoid collisions with other blocks.
        'However, since this block was originally storing settings in ini (strategies / portfolios,
        'we continue to use an ini here. If there are other blocks that only need settings
        'between system runs we then use msSettingsXML as the parent name in the xml file

        Dim strStack As String = String.Empty
        Try
            ' Settings are keyed by this block's unique ID inside the strategy's ini data, with
            ' the strategy password and optional database.
            Dim oIni As New OSUtility.CIni(sStrategyPath, msUniqueID, sStrategyPassWord, oDB)

            ApplySettings(oIni)
            ' ApplySettings returns 1 Jan 1970 when no date is stored, so a first load stamps
            ' today's date and writes it back at once.
            If mdSettingsDate = #1/1/1970# Then
                mdSettingsDate = Now.Date
                oIni.SaveData("General", "SettingsDate", mdSettingsDate)
            End If
            oIni.Dispose()
            ' Freshly loaded settings match storage, so the block is clean even if a date was just
            ' written.
            mbDirty = False

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStack)
        End Try

    End Sub

    Public Overrides Sub SaveSettings(ByVal sPath As String, ByVal bReSave As Boolean)

        Dim strStack As String = String.Empty
        Try

            Dim oIni As New OSUtility.CIni(sPath, msUniqueID)

            ' The settings date only moves forward when something changed; an unchanged block
            ' keeps its old date on resave.
            If mbDirty Then
                mdSettingsDate = Now
            End If

            SaveINISettings(oIni)
            mbDirty = False

            oIni.Dispose()

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStack)
        End Try

    End Sub
    Friend Sub SaveINISettings(ByVal oIni As OSUtility.CIni)
        oIni.SaveData("General", "SettingsDate", mdSettingsDate)

    End Sub

    Private Sub ApplySettings(ByVal oIni As OSUtility.CIni)
        '  THIS is ONLY called from the XML loader (READ) and the LoadSettings when reading an INI

        mdSettingsDate = oIni.LoadData("General", "SettingsDate", #1/1/1970#)
    End Sub
    Public Overrides Function EditSettings(ByVal sProfileName As String, ByVal sStrategyPath As String, ByVal delAddBlock As CStrategyBlockBase.DelegateAddStrategyMakerBlock) As Boolean
        Dim strStack As String = String.Empty
        Try

            EditSettings = EditSettingsEx(sProfileName, sStrategyPath, Nothing, delAddBlock)

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStack)
        End Try

    End Function
    Public Overrides Function EditSettingsEx(ByVal sProfileName As String, ByVal sPath As String, ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter, ByVal delAddBlock As CStrategyBlockBase.DelegateAddStrategyMakerBlock) As Boolean

        Dim strStack As String = String.Empty
        Try

            ' Access to any one of the three asset classes is enough to open the editor; the
            ' analysis itself checks the symbol's own class.
            If Not (goSecurity.AuthorizedARM2Stocks() Or goSecurity.AuthorizedARM2Futures() Or goSecurity.AuthorizedARM2Funds()) Then
                MsgBox(TL("You're not authorized to use ARM2."), vbExclamation, "Not Authorized")
                Return False
            End If

            Dim frmARM2Form As New frmBlockARM2R3
            Dim bChangesMade As Boolean
            InitUI(frmARM2Form.ctlBlockARM2R31, sPath)


            ' Only an OK close counts as a change; the control's values are read back before it is
            ' terminated and the form disposed.
            bChangesMade = (frmARM2Form.ShowDialog() = DialogResult.OK)
            If bChangesMade Then
                GetValuesFromUI(frmARM2Form.ctlBlockARM2R31)
            End If
            frmARM2Form.ctlBlockARM2R31.Terminate()
            frmARM2Form.Dispose()


            Return bChangesMade

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStack)
        End Try

    End Function

    Public Overrides Sub DeleteSettings(ByVal sPath As String)

        Dim strStack As String = String.Empty
        Try

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStack)
        End Try

    End Sub

#End Region

#Region " Analyze Initialization "

    Public Overrides Sub SetTimeFrames(ByVal nNumPCs As Short, ByRef anPeriodicity() As enuPeriodicity, ByRef anCompression() As Short)

        Dim strStack As String = String.Empty
        Try

            ' CPeriod acts as comparer, so timeframes are sorted by period and each period object
            ' is both key and value.
            mcolTimeframes = New SortedList(New CPeriod, nNumPCs)    'key and item will match
            Dim oPeriod As CPeriod

            For nPC As Integer = 0 To nNumPCs - 1
                oPeriod = New CPeriod(CType(anPeriodicity.GetValue(nPC), enuPeriodicity), CType(anCompression.GetValue(nPC), Short))
                ' A period given twice makes SortedList.Add throw, which lands in the catch below
                ' and stops the remaining periods from being added.
                mcolTimeframes.Add(oPeriod, oPeriod)
            Next

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStack)
        End Try

    End Sub

#End Region

#Region " Parameters "


    Public Overrides Sub GetParameterList(ByVal colList As SortedList)

        Dim strStack As String = String.Empty
        Try


        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStack)
        End Try

    End Sub

    Public Overrides Sub SetParameters(ByVal colList As SortedList, ByVal bResetTraining As Boolean)

        Dim strStack As String = String.Empty
        Try


        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStack)
        End Try

    End Sub

#End Region

#Region " Voting / Chaining"


    Public Overrides Sub SetBlocks(ByVal sBaseStrategy As String, ByVal asBaseUniqueID() As String, ByVal asStrategy() As String, ByVal asUniqueID() As String, ByVal nIndex As Integer, ByVal bSaveSettings As Boolean)
        Dim strStack As String = String.Empty
        Try


        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStack)
        End Try

    End Sub

    Public Overrides Sub Plot(ByVal sUniqueID As String, ByVal sName As String, ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal oSymbol As INSSymbol, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByVal oPlot As CSystemPlotExBase, ByVal oDisplaySettings As INSDisplaySettings, ByRef tSettings As TypeAnalyzeSettings)
        Dim strStack As String = String.Empty
        Try


        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStack)
        End Try

    End Sub

    Public Overrides Sub ClickVote(ByVal nButton As Short, ByVal nShift As Short, ByVal sStrategyID As String, ByVal sBlockID As String, ByVal oDP As CNSDPBase, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As INSSymbol, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lRec As Integer, ByVal sStrategyPath As String)
        Dim strStack As String = String.Empty
        Try

            MsgBox("Click voteline: " & lRec.ToString)

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStack)
        End Try

    End Sub

    Public Overrides Sub ClickTrack(ByVal nButton As Short, ByVal nShift As Short, ByVal sUniqueID As String, ByVal oDP As CNSDPBase, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tSettings As TypeAnalyzeSettings, ByVal sName As String, ByVal nType As enuTrackType)
        Dim strStack As String = String.Empty
        Try

            MsgBox("Click " & nType.ToString & ": " & sName)

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStack)
        End Try

    End Sub

#Region " ANALYZE ENGINE "



#End Region



#End Region


    Public Overrides Sub Analyze(ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal bOptimize As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As INSSymbol, ByVal oResult As CVotingResultBase, ByRef oSignals As CVotingSignalsBase, ByRef anScoreLong() As Short, ByRef anScoreShort() As Short)
        Dim strStack As String = String.Empty
        Try

            'this is always called internally from the portfolio vote line engine, so we can simplify things here.
            Dim oPeriod As New CPeriod(nPeriodicity, nCompression)
            ' The probe record -1 and a Nothing probe output tell DoAnalyze this is a normal run
            ' whose vote line is saved.
            DoAnalyze(oDP, oPeriod, lStartRec, lNumRec, bOptimize, oSymbol, oSignals, Nothing, -1, tSettings.dBTEndDate)


        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStack)
        End Try

    End Sub

    ''' <summary>
    ''' Loads into the shared network object the long (slot 0) and short (slot 1) networks for the
    ''' symbol's asset class, and returns the matching knowledge base through oARM2KB. It returns
    ''' False only for symbol types in no Case, and then oARM2KB is left unset.
    ''' </summary>
    Friend Function GetKBAndNetwork(ByVal nSymbolType As enuSymbolType, ByRef oARM2KB As CARM2KB, ByVal sCommodity As String) As Boolean

        Dim sNetwork As String

        sNetwork = UserAppPath() & "\ARM2Networks\"
        Select Case nSymbolType


            Case enuSymbolType.enuSymbolTypeStock, enuSymbolType.enuSymbolTypeIndex, enuSymbolType.enuSymbolTypeFuture

                sNetwork = sNetwork & "Stocks\"
                ' The stock networks are reloaded only when another class was loaded last, so runs
                ' over many stocks reuse the loaded files.
                If moLastNetwork.NetWorkType <> CARM2R3.enuNetworkType.enuNetworkTypeStocks Then

                    moLastNetwork.LoadNetwork(sNetwork & "stocks_L.net", CARM2R3.enuNetworkType.enuNetworkTypeStocks, 0)
                    moLastNetwork.LoadNetwork(sNetwork & "stocks_S.net", CARM2R3.enuNetworkType.enuNetworkTypeStocks, 1)

                End If

                oARM2KB = moStocksKB

            Case enuSymbolType.enuSymbolTypeFund

                sNetwork = sNetwork & "Funds\"
                If moLastNetwork.NetWorkType <> CARM2R3.enuNetworkType.enuNetworkTypeFunds Then

                    moLastNetwork.LoadNetwork(sNetwork & "funds_L.net", CARM2R3.enuNetworkType.enuNetworkTypeFunds, 0)
                    moLastNetwork.LoadNetwork(sNetwork & "funds_S.net", CARM2R3.enuNetworkType.enuNetworkTypeFunds, 1)

                End If

                oARM2KB = moFundsKB

            ' Futures networks may be per commodity, so they are reloaded on every call without
            ' checking the last type.
            Case enuSymbolType.enuSymbolTypeCommodity, enuSymbolType.enuSymbolTypeForex, enuSymbolType.enuSymbolTypeFuture

                sNetwork = sNetwork & "Futures\"
                ' If either the long or short file for the commodity is missing, both fall back to
                ' the generic "Futures" network; for example commodity "XY" without XY_S.net loads
                ' Futures_L.net and Futures_S.net.
                If Not FileExists(sNetwork & sCommodity & "_L.net") _
                    Or Not FileExists(sNetwork & sCommodity & "_S.net") Then

                    sCommodity = "Futures"

                End If

                moLastNetwork.LoadNetwork(sNetwork & sCommodity & "_L.net", CARM2R3.enuNetworkType.enuNetworkTypeFutures, 0)
                moLastNetwork.LoadNetwork(sNetwork & sCommodity & "_S.net", CARM2R3.enuNetworkType.enuNetworkTypeFutures, 1)

                oARM2KB = moFuturesKB

            Case enuSymbolType.enuSymbolTypeNotSet, _
                enuSymbolType.enuSymbolTypeForex, _
                enuSymbolType.enuSymbolTypeStockSpread, _
                enuSymbolType.enuSymbolTypeOption
                'in the case of intraday/unknown; use the stock network
                ' this would fail if we're not using daily, but taking a guess anyways here.
                sNetwork = sNetwork & "Stocks\"
                If moLastNetwork.NetWorkType <> CARM2R3.enuNetworkType.enuNetworkTypeStocks Then

                    moLastNetwork.LoadNetwork(sNetwork & "stocks_L.net", CARM2R3.enuNetworkType.enuNetworkTypeStocks, 0)
                    moLastNetwork.LoadNetwork(sNetwork & "stocks_S.net", CARM2R3.enuNetworkType.enuNetworkTypeStocks, 1)

                End If

                oARM2KB = moStocksKB


            Case Else
                Return False

        End Select

        Return True

    End Function

#Region " UI "

    ''' <summary>
    ''' Gives the settings control the network lists built at first construction, along with this
    ''' block's unique ID.
    ''' </summary>
    Friend Sub InitUI(ByVal oCtl As ctlBlockARM2R3, ByVal sPath As String)

        oCtl.Initialize(sPath, msUniqueID, mcolStocks, mcolFutures, mcolFunds)

    End Sub

    Friend Sub GetValuesFromUI(ByVal oCtl As ctlBlockARM2R3)
        oCtl.GetValues()
    End Sub

    ''' <summary>
    ''' Fills colNetWorks with every network that has all four files (_L.NET, _S.NET, _L.CFG,
    ''' _S.CFG), sorted by name, with the default network moved to the front.
    ''' </summary>
    Private Sub LoadNetWorks(ByVal colNetWorks As ArrayList, ByVal sDirectory As String, ByVal sDefaultNetWork As String)

        Dim sFile As String
        Dim sNetWork As String
        Dim oFile As System.IO.FileInfo
        Dim bHasDefault As Boolean

        ' A missing folder leaves the list empty rather than raising an error.
        If DirectoryExists(sDirectory) = False Then Exit Sub

        sFile = Dir(sDirectory & "\*_L.NET")

        Do While Len(sFile) > 0

            oFile = New System.IO.FileInfo(sDirectory & "\" & sFile)
            ' Drops the six-character "_L.NET" suffix; for example "TECH_L.NET" gives "TECH".
            sNetWork = Left(oFile.Name, Len(oFile.Name) - 6)

            If FileExists(sDirectory & sNetWork & "_L.NET") And
                FileExists(sDirectory & sNetWork & "_S.NET") And
                FileExists(sDirectory & sNetWork & "_L.CFG") And
                FileExists(sDirectory & sNetWork & "_S.CFG") Then

                ' The default network is held back from the sort; with Stocks, ABC and TECH
                ' present the list ends as Stocks, ABC, TECH.
                If StrComp(sDefaultNetWork, sNetWork, CompareMethod.Text) = 0 Then

                    bHasDefault = True

                Else

                    ' Names other than the default are upper-cased, while the default is inserted
                    ' below with the casing passed in.
                    colNetWorks.Add(UCase(sNetWork))

                End If

            End If

            ' Calling Dir with no argument continues the same pattern search and returns an empty
            ' string when it is done.
            sFile = Dir()

        Loop

        colNetWorks.Sort()

        If bHasDefault Then

            colNetWorks.Insert(0, sDefaultNetWork)

        End If

    End Sub
#End Region

#Region " Analyze Engine "

    ''' <summary>
    ''' Runs the ARM2 filter over records lStartRec to lStartRec + lNumRec - 1. When nProbeRec is -1
    ''' the result is written as the vote line; otherwise nothing is saved, and the network output
    ''' for record nProbeRec is returned in tARM2Probe.
    ''' </summary>
    Private Sub DoAnalyze(ByVal oDP As COTDPBase, ByVal oPeriod As CPeriod, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal bOptimize As Boolean, ByVal oSymbol As INSSymbol, ByRef oSignals As CVotingSignalsBase, ByRef tARM2Probe As CARM2KB.ARM2_KBOutput, ByVal nProbeRec As Integer, ByVal dBTEndDate As Date)
        Dim oARM2KB As CARM2KB
        Dim oTrack As CVotingSignals.TypeTrack
        Dim anDummy() As Integer
        Dim nEnd As Integer
        Dim nToday As Integer
        Dim anARMRec() As Integer
        Dim anARMSig() As Integer
        Dim nSys As Integer
        Dim sTrackSystem As String
        Dim anSysVoteLine() As Short
        Dim anSysSig()() As Integer
        Dim asSystem() As String
        Dim atSysStats() As TypeSysStats
        Dim nSysSig As Integer
        Dim nNumSystems As Integer
        Dim nTrack As Integer
        Dim anSysBarTrack() As Integer
        Dim afOpen() As Single
        Dim afClose() As Single
        Dim afHigh() As Single
        Dim afLow() As Single
        Dim afVolume() As Single
        Dim anSPDayRecs() As Integer
        Dim anMPDayRecs() As Integer
        Dim anLPDayRecs() As Integer
        Dim anSVDayRecs() As Integer
        Dim anMVDayRecs() As Integer
        Dim anLVDayRecs() As Integer
        Dim afWeights() As Single = {1}
        Dim tARM2KBInfo As CARM2KB.ARM2_KBOutput
        Dim strStack As String = String.Empty

        Try

            ' Authorization is checked for the data's own symbol type, so a user cleared for
            ' stocks only gets no filtering on futures.
            If Not goSecurity.AuthorizedARM2(CType(oDP, CNSDPBase).SymbolType) Then Exit Sub
            If CPeriod.IsTimeBased(oPeriod.Periodicity) = False Then Exit Sub 'only timebased

            ' Collects the incoming voted signals for this period; with none there is nothing to
            ' filter and the vote line is left as it was.
            oTrack = New CVotingSignals.TypeTrack(oSignals, oPeriod, anDummy, anDummy)

            If oTrack.nNumSignals = 0 Then Exit Sub

            nEnd = lStartRec + lNumRec - 1

            nNumSystems = oSignals.NumTracks(oPeriod.Periodicity, oPeriod.Compression)

            ' Sized so that every record up to nEnd can be indexed directly by AnalyzeDay when it
            ' writes scores.
            ReDim anSysVoteLine(lStartRec + lNumRec - 1)
            ReDim anSysSig(nNumSystems - 1)
            ReDim asSystem(nNumSystems - 1)
            ReDim atSysStats(nNumSystems - 1)


            nSysSig = 0

            ' Only tracks that have signals in range are kept, packed from index 0, so nSysSig
            ' ends as the count of usable systems and is passed on as the system count.
            For nSys = 0 To nNumSystems - 1

                'Get the tracks sig index
                ReDim anSysBarTrack(lStartRec + lNumRec)

                If oSignals.TrackSignalsRange(oPeriod.Periodicity, oPeriod.Compression, nSys, 0, lStartRec + lNumRec, sTrackSystem, False, False, Nothing, Nothing, anSysBarTrack, Nothing) > 0 Then
                    anSysSig(nSysSig) = anSysBarTrack
                    ' The system name is the track name cut at its last "-" and then at its last
                    ' ":"; for example "MACD:12-3" gives "MACD:12" and then "MACD", the key used
                    ' in gcolAllSystemObjects.
                    If sTrackSystem.LastIndexOf("-"c) < 0 Then
                        asSystem(nSysSig) = sTrackSystem
                    Else
                        asSystem(nSysSig) = Mid(sTrackSystem, 1, sTrackSystem.LastIndexOf("-"c))
                    End If
                    If sTrackSystem.LastIndexOf(":"c) >= 0 Then
                        sTrackSystem = asSystem(nSysSig)
                        asSystem(nSysSig) = Mid(sTrackSystem, 1, sTrackSystem.LastIndexOf(":"c))
                    End If


                    ' Statistics are taken up to the backtest end date; AnalyzeDay reads the
                    ' system parameters from them.
                    oSignals.TrackStatistics(oPeriod.Periodicity, oPeriod.Compression, CShort(nSys), dBTEndDate, atSysStats(nSysSig))
                    nSysSig = nSysSig + 1
                End If

            Next nSys


            ' With no usable network the vote line is cleared to zero records, except during a
            ' probe.
            If GetKBAndNetwork(CType(oDP, CNSDPBase).SymbolType, oARM2KB, oSymbol.Commodity) = False Then

                If nProbeRec = -1 Then  'do not save this (it is graphic based "what if")
                    oSignals.SetVoteLine(oPeriod.Periodicity, oPeriod.Compression, CType(oDP, CNSDPBase).NumRec, 0, Nothing, Nothing, Nothing, Nothing, Nothing)
                End If
                Exit Sub


            End If

            moLastNetwork.Reset() 'make sure it does not contain signs from last use

            ' The price arrays are fetched once and shared by every AnalyzeDay call.
            afOpen = CType(oDP, CNSDPBase).ArrOpen
            afClose = CType(oDP, CNSDPBase).ArrClose
            afHigh = CType(oDP, CNSDPBase).ArrHigh
            afLow = CType(oDP, CNSDPBase).ArrLow
            afVolume = CType(oDP, CNSDPBase).ArrVolume


            ' Index 0 and index 1 of the pivot-point calculation are taken for the short, medium
            ' and long terms, each with a single weight of 1; AnalyzeDay passes each pair to the
            ' pivot-point builder.
            anSPDayRecs = oDP.GetDPCalculation(enuDPCalculationType.enuDPCalculationTypePivotPoints, enuTerm.enuTermShort, afWeights).ArrayIntegerData(0)
            anMPDayRecs = oDP.GetDPCalculation(enuDPCalculationType.enuDPCalculationTypePivotPoints, enuTerm.enuTermMedium, afWeights).ArrayIntegerData(0)
            anLPDayRecs = oDP.GetDPCalculation(enuDPCalculationType.enuDPCalculationTypePivotPoints, enuTerm.enuTermLong, afWeights).ArrayIntegerData(0)

            anSVDayRecs = oDP.GetDPCalculation(enuDPCalculationType.enuDPCalculationTypePivotPoints, enuTerm.enuTermShort, afWeights).ArrayIntegerData(1)
            anMVDayRecs = oDP.GetDPCalculation(enuDPCalculationType.enuDPCalculationTypePivotPoints, enuTerm.enuTermMedium, afWeights).ArrayIntegerData(1)
            anLVDayRecs = oDP.GetDPCalculation(enuDPCalculationType.enuDPCalculationTypePivotPoints, enuTerm.enuTermLong, afWeights).ArrayIntegerData(1)


            For nTrack = 0 To oTrack.nNumSignals - 1

                nToday = oTrack.anRec(nTrack)
                ' Voted signals outside the requested window are skipped, so a probe run from
                ' record 0 to nRec sees every signal up to the probe bar.
                If (lStartRec <= nToday) And (nToday <= nEnd) Then

                    AnalyzeDay(CType(oDP, CNSDPBase).Date(nToday), afOpen, afClose, afHigh, afLow, afVolume, nToday, nEnd, anSPDayRecs, anMPDayRecs, anLPDayRecs, anSVDayRecs, anMVDayRecs, anLVDayRecs, bOptimize, oSymbol, oSignals, oARM2KB, oTrack.anSig(nTrack), anSysSig, asSystem, atSysStats, nSysSig, anARMSig, anARMRec, anSysVoteLine, tARM2KBInfo)
                    ' The output is captured as it stands after the probe bar; AnalyzeDay leaves
                    ' it unchanged on bars where no system reaches the network.
                    If nProbeRec = nToday Then
                        tARM2Probe = tARM2KBInfo
                    End If

                End If

            Next

            If nProbeRec = -1 Then 'do not save this (it is graphic based "what if")

                ' If no signal passed the cutoff the vote line is written empty.
                If anARMRec Is Nothing Then

                    oSignals.SetVoteLine(oPeriod.Periodicity, oPeriod.Compression, CType(oDP, CNSDPBase).NumRec, 0, Nothing, Nothing, Nothing, Nothing, Nothing)

                Else

                    Dim anTestArm(anARMSig.Length - 1) As Integer
                    For i As Integer = 0 To anARMSig.Length - 1
                        ' Each value passes through CShort, so values outside the Short range
                        ' raise OverflowException and end up in the catch below.
                        anTestArm(i) = CShort(anARMSig(i))
                    Next

                    ' The same score array is passed for both long and short scores; it holds a
                    ' percentage only on kept records and zero elsewhere.
                    oSignals.SetVoteLine(oPeriod.Periodicity, oPeriod.Compression, CType(oDP, CNSDPBase).NumRec, anARMRec.GetLength(0), anARMRec, anTestArm, Nothing, anSysVoteLine, anSysVoteLine)

                End If

            End If

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStack)
        End Try

    End Sub

    ''' <summary>
    ''' Scores one voted signal bar. It walks the systems whose signal at nToday has the same sign
    ''' as the vote. For the first one whose network output has good hits, it uses good hits / (good
    ''' + bad) * 100 as the score. It appends the record and signal to the ARM output arrays when
    ''' the score qualifies.
    ''' </summary>
    Private Sub AnalyzeDay( _
                            ByVal dToday As Date, _
                            ByVal afOpen() As Single, _
                            ByVal afClose() As Single, _
                            ByVal afHigh() As Single, _
                            ByVal afLow() As Single, _
                            ByVal afVolume() As Single, _
                            ByVal nToday As Integer, _
                            ByVal nEnd As Integer, _
                            ByVal anShortPPivots() As Integer, _
                            ByVal anMediumPPivots() As Integer, _
                            ByVal anLongPPivots() As Integer, _
                            ByVal anShortVPivots() As Integer, _
                            ByVal anMediumVPivots() As Integer, _
                            ByVal anLongVPivots() As Integer, _
                            ByVal bOptimize As Boolean, _
                            ByVal oSymbol As INSSymbol, _
                            ByRef oSignals As CVotingSignalsBase, _
                            ByVal oARM2KB As CARM2KB, _
                            ByVal nVotedSig As Integer, _
                            ByVal anSysSig()() As Integer, _
                            ByVal asSystem() As String, _
                            ByVal atSysStats() As TypeSysStats, _
                            ByVal nNumSystems As Integer, _
                            ByRef anARMRec() As Integer, _
                            ByRef anARMSig() As Integer, _
                            ByRef anARMScore() As Short, _
                            ByRef kboutput As CARM2KB.ARM2_KBOutput)


        Dim oKBInfo As CARM2KB.ARM2_CalcKeyOutput = New CARM2KB.ARM2_CalcKeyOutput
        Dim afParm() As Single
        Dim oSysInfo As CSystemBase
        Dim oPivotPoint As CARM2KB.ARM2_PivotPoint = Nothing
        Dim nSys As Integer
        Dim nVotedFunctionReturnVal As Single = 0.0R
        Dim nCurFunctionReturnVal As Single
        Dim sNewSigSys As Char
        Dim nPeriods As Single
        Dim nVotedSigSign As enuSigSign
        Dim nCurSigSign As enuSigSign
        Dim desckbinfo As String


        ' The vote's sign is computed once and compared against each system's sign at the same
        ' bar.
        nVotedSigSign = SigSign(nVotedSig)
        For nSys = 0 To nNumSystems - 1
            nCurSigSign = SigSign(GetSignal(nToday, anSysSig(nSys), Tolerance, False))   'use default tolerance for bars This call is redundant dot net does this now

            If nCurSigSign = enuSigSign.enuLong Then
                ' The letter L, S or blank tells the network which side the system is on.
                sNewSigSys = "L"
            ElseIf nCurSigSign = enuSigSign.enuShort Then
                sNewSigSys = "S"
            Else
                sNewSigSys = " "
            End If

            If nVotedSigSign = nCurSigSign Then

                ' Pivot points are built lazily, only once an agreeing system is found, and then
                ' reused for the other systems on this bar.
                If oPivotPoint Is Nothing Then
                    oPivotPoint = New CARM2KB.ARM2_PivotPoint
                    oPivotPoint.GetPivotPionts(nToday, nEnd, afClose, afHigh, afLow, anShortPPivots, anShortVPivots, enuTerm.enuTermShort)
                    oPivotPoint.GetPivotPionts(nToday, nEnd, afClose, afHigh, afLow, anMediumPPivots, anMediumVPivots, enuTerm.enuTermMedium)
                    oPivotPoint.GetPivotPionts(nToday, nEnd, afClose, afHigh, afLow, anLongPPivots, anLongVPivots, enuTerm.enuTermLong)
                End If

                afParm = atSysStats(nSys).resParm

                oSysInfo = CType(gcolAllSystemObjects(asSystem(nSys)), CSystemBase)
                nPeriods = 0
                ' A length is taken only when the system's first parameter name contains "Periods"
                ' in any case; otherwise the key is built with zero periods.
                If oSysInfo.NumParameters > 0 Then
                    If InStr(oSysInfo.ParameterName(0), "Periods", CompareMethod.Text) Then
                        nPeriods = afParm(0)
                    End If
                End If


                oKBInfo = oARM2KB.CalcKey(nToday, dToday, nPeriods, afOpen, afClose, afHigh, afLow, afVolume, oPivotPoint)
                ' Systems for which no key can be built are skipped.
                If oKBInfo Is Nothing Then
                    Continue For
                End If


                ' The network is queried with the medium term; kboutput is ByRef, so the caller
                ' keeps this output even when it does not win.
                kboutput = moLastNetwork.MICROPREDITOR(asSystem(nSys), sNewSigSys, enuTerm.enuTermMedium, oKBInfo)

                If Not kboutput Is Nothing Then

                    ' A zero total means no history for this key, so the system is passed over
                    ' rather than dividing by zero.
                    If CShort(kboutput.nGHits + kboutput.nLHits) <> 0 Then

                        ' The division is floating point; for example 7 good and 3 bad hits give 7
                        ' / 10 * 100 = 70, which clears the cutoff of 60.
                        nCurFunctionReturnVal = CSng((kboutput.nGHits / CShort(kboutput.nGHits + kboutput.nLHits)) * 100)

                        If nCurFunctionReturnVal > nVotedFunctionReturnVal Then

                            nVotedFunctionReturnVal = nCurFunctionReturnVal
                            desckbinfo = kboutput.skbInfo


                            ' The running best starts at zero, so the first system with any good
                            ' hits sets the score and ends the search.
                            Exit For

                        End If

                    End If

                End If

            End If

        Next nSys

        ' Optimization keeps every positive score so results can be compared; normal runs keep
        ' only scores of at least ADVISORCUTOFF.
        If nVotedFunctionReturnVal > 0 AndAlso (bOptimize Or (nVotedFunctionReturnVal >= ADVISORCUTOFF)) Then

            If anARMRec Is Nothing Then
                ' The arrays start with one slot and then grow by one per kept bar, staying
                ' parallel so each slot pairs a record with its signal.
                ReDim anARMRec(0)
                ReDim anARMSig(0)

            Else
                ReDim Preserve anARMRec(anARMRec.GetLength(0))
                ReDim Preserve anARMSig(anARMSig.GetLength(0))
            End If

            anARMRec(anARMRec.GetLength(0) - 1) = nToday
            anARMSig(anARMSig.GetLength(0) - 1) = nVotedSig

            ' nToday never exceeds nEnd, which is the last index of the score array sized in
            ' DoAnalyze.
            anARMScore(nToday) = CShort(nVotedFunctionReturnVal)


        End If

    End Sub

    Private Sub DoAssistant()


    End Sub

    Private Sub DoVoteProbe()

    End Sub

    ''' <summary>
    ''' Re-runs the analysis from record 0 through nRec with nRec as the probe record, so the saved
    ''' vote line is untouched. It then hands the network output for that bar to the probe control.
    ''' </summary>
    Friend Sub SetupVoteProbe(ByRef oARMR3Probe As ctlBlockARM2R3Probe, ByVal oSignals As CVotingSignalsBase, ByVal dBTEndDate As Date, ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal oSymbol As INSSymbol, ByVal nVotedSignal As enuSigSign)

        Dim oPeriod As New CPeriod(oDP.Periodicity, oDP.Compression)
        Dim tARM2KBInfo As CARM2KB.ARM2_KBOutput

        ' bOptimize is False here, so the probe sees the same cutoff as a normal run.
        DoAnalyze(CType(oDP, COTDPBase), oPeriod, 0, nRec + 1, False, oSymbol, oSignals, tARM2KBInfo, nRec, dBTEndDate)
        oARMR3Probe.SetupVoteProbe(oDP, oSignals, nRec, tARM2KBInfo, nVotedSignal)

    End Sub

#End Region

End Class
