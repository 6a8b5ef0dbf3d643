' Connects a voting-strategy block to an external AI service over HTTP and turns the service's
' per-bar answers into votes. The settings are the profile, the signal rating threshold, the long
' and short filter expressions, three reference symbols and a training flag; they move between
' fields and a CIni store through ApplySettings and SaveINISettings, and the same store carries
' them through serialization. LoadSettings is expected to run first: it reads the settings, calls
' ConnectToFulgent to get a client id plus the profile and expert lists, and compiles the filter
' expressions into scripts. In Analyze, the collect pass uploads reference-symbol, filter and bar
' data for training, and the train pass clears the training flag and saves. The analyze pass posts
' the bars, fetches signals with their expert sources and ratings, and keeps a signal only when
' its expert is enabled and its rating meets the threshold, all through one shared web client that
' has a per-request timeout.
Imports EldeLin
Imports OSUtility
Imports OSIndi
Imports OSVBA
Imports System.Text
Imports System.Net
Imports WelmeLor
Imports System.Runtime.Serialization
Imports System.Runtime.InteropServices
Imports System.Security.Permissions
Imports System.Windows.Forms

''' <summary>
''' The block is serialized through GetObjectData and the matching protected constructor, both of
''' which move the settings as a single CIni value rather than field by field.
''' </summary>
<Serializable()>
Public Class CBlockFulgentAI
    Inherits Global.EldeLin.CStrategyBlockBase
    Implements ISerializable

    ''' <summary>
    ''' Milliseconds, as WebRequest.Timeout expects, so each service request waits ten seconds at
    ''' most.
    ''' </summary>
    Private Const TIMEOUT As Integer = 10000
    ''' <summary>
    ''' The service's address: the application setting "FulgentAI" (appSettings of the program's
    ''' config), else the service on this machine.
    ''' </summary>
    Private Shared ReadOnly Property URL As String
        Get
            Return If(System.Configuration.ConfigurationManager.AppSettings("FulgentAI"), "http://127.0.0.1/fulgent/")
        End Get
    End Property
    Private Const WARMUP As Integer = 500

    ''' <summary>
    ''' PassRating maps each member to a minimum rating: enu65 needs 65 or more, up to enu85 needing
    ''' 85. The value stored in settings is the member's number, so the default of 1 read in
    ''' ApplySettings means enu65.
    ''' </summary>
    Public Enum enuSignalRating
        enu65 = 1
        enu70 = 2
        enu75 = 3
        enu80 = 4
        enu85 = 5
    End Enum

    ''' <summary>
    ''' File name of the strategy without its extension, set in LoadSettings. It prefixes the filter
    ''' script names and is passed to the script compiler as the strategy.
    ''' </summary>
    Private msStrategy As String
    Private msLongFilter As String
    Private msShortFilter As String
    Private moWebClient As WebClient
    ''' <summary>
    ''' Stays 0 until ConnectToFulgent parses an id from the Connect reply. AnalyzePC treats 0 as
    ''' "not connected" and reconnects.
    ''' </summary>
    Private mnClientID As Integer
    Private msProfile As String
    Private mnSignalRating As enuSignalRating
    Private mbTrain As Boolean
    ''' <summary>
    ''' Strategy path kept from LoadSettings, so that the train pass can save to it and a silent
    ''' reconnect can reread the expert flags from it.
    ''' </summary>
    Private msPath As String
    ''' <summary>
    ''' Profile name mapped to the expert names the service listed for it, rebuilt on every
    ''' ConnectToFulgent.
    ''' </summary>
    Private mlistProfiles As SortedList(Of String, String())
    ''' <summary>
    ''' Keyed "profile_expert", holding whether that expert's signals count. ExpertEnabled looks
    ''' values up in this list.
    ''' </summary>
    Private mlistEnableExperts As SortedList(Of String, Boolean)
    ''' <summary>
    ''' Keyed "symbol;periodicity;compression", holding the last bar date already uploaded for that
    ''' reference series, so an unchanged series is not sent again.
    ''' </summary>
    Private mcolRefSymbols As SortedList(Of String, Date)
    Private msIndex As String = "$SPX"
    Private msVolatility As String = "$VIX"
    Private msBenchmark As String = "SPY"

    ''' <summary>
    ''' A new block has the settings LoadSettings gives when nothing is stored, no profiles or
    ''' experts yet and no web client: it connects to the service when LoadSettings runs.
    ''' </summary>
    Public Sub New()
        ' Starting from an empty store gives every field its ApplySettings default, including the
        ' 1970 settings-date sentinel.
        ApplySettings(New CIni)
        mlistProfiles = New SortedList(Of String, String())
        mlistEnableExperts = New SortedList(Of String, Boolean)
        mcolRefSymbols = New SortedList(Of String, Date)
        ' Marked dirty so that the first SaveSettings stamps a fresh settings date.
        mbDirty = True
    End Sub

    ''' <summary>
    ''' Restores only the stored settings. The profile, expert and reference-symbol lists and the
    ''' web client stay unset until LoadSettings connects.
    ''' </summary>
    Protected Sub New(oData As SerializationInfo, oContext As StreamingContext)
        Dim oIni As CIni

        oIni = oData.GetValue("oIni", GetType(CIni))
        ApplySettings(oIni)
        mbDirty = True
        ' The deserialized copy gets the current time, replacing any settings date read from the
        ' stored CIni.
        mdSettingsDate = Now()
    End Sub

    <SecurityPermission(SecurityAction.Demand, SerializationFormatter:=True)>
    Protected Sub GetObjectData(oData As SerializationInfo, oContext As StreamingContext) Implements ISerializable.GetObjectData
        Dim oIni As CIni

        oIni = New CIni
        ' Writes the same keys that SaveSettings writes, including the expert flags, so a
        ' serialized block carries them as well.
        SaveINISettings(oIni)
        oData.AddValue("oIni", oIni, GetType(CIni))
    End Sub

    Public Overrides Function Name() As String
        Dim sNativeInfo As String = String.Empty

        Try
            Name = "Fulgent AI"
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Overrides Function Description() As String
        Dim sNativeInfo As String = String.Empty

        Try
            ' The profile name, followed by "Train" on a second line while training is switched
            ' on.
            Description = msProfile & IIf(mbTrain, vbNewLine & "Train", "")
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Overrides Function LongDescription() As String
        Dim sNativeInfo As String = String.Empty

        Try
            LongDescription = "Interface block for Fulgent AI"
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Overrides ReadOnly Property Symbol() As String
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                Symbol = String.Empty
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property Timeframe() As Integer
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                Timeframe = 0
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property Trainable() As Global.EldeLin.enuAITrain
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                ' The train pass in Analyze clears mbTrain, so after one training run the block
                ' reports that it needs no training.
                If mbTrain Then
                    Trainable = enuAITrain.enuAITrainFull
                    Exit Property
                End If

                Trainable = enuAITrain.enuAITrainNone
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
                ' Votes reach the engine through SetVoteLine in AnalyzePC. The block draws no
                ' tracks and sets no filters.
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
                HasFilters = False
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property AllowedAsLastBlock() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                AllowedAsLastBlock = False
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides Sub LoadSettings(sStrategyPath As String, sProfilePath As String, sResultsPath As String, sStrategyPassWord As String)
        Dim sNativeInfo As String = String.Empty

        Try
            ' Passing no database makes the full overload read its settings from the strategy path
            ' itself.
            LoadSettings(sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, Nothing, Nothing)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Sub LoadSettings(sStrategyPath As String, sProfilePath As String, sResultsPath As String, sStrategyPassWord As String, oDB As DAO.Database, oADOConn As System.Data.OleDb.OleDbConnection)
        Dim sNativeInfo As String = String.Empty
        Dim oIni As CIni
        Dim sINIPath As String

        Try
            ' Kept for the later save in the train pass and for silent reconnects in AnalyzePC.
            msPath = sStrategyPath

            ' When a database is given, its name stands in for the path, both for the settings
            ' store and for deriving the strategy name.
            If oDB Is Nothing Then
                sINIPath = sStrategyPath
            Else
                sINIPath = oDB.Name
            End If

            ' For example, a path ending in MyStrat.ini gives the strategy name MyStrat.
            msStrategy = IO.Path.GetFileNameWithoutExtension(sINIPath)
            goProcess.ProcessMajor = TL("Loading: %1: %2", msStrategy, msUniqueID)
            oIni = New CIni(sINIPath, msUniqueID, sStrategyPassWord, oDB)
            ApplySettings(oIni)

            ' The 1970 value is the default ApplySettings returns when no date is stored, so a
            ' strategy that has never been saved gets the current time written back right away.
            If mdSettingsDate = #1/1/1970# Then
                mdSettingsDate = Now
                oIni.SaveData("General", "SettingsDate", mdSettingsDate)
            End If

            oIni.Dispose()

            ' Not silent, so a failed connection shows the user a message box here, unlike the
            ' reconnect in AnalyzePC.
            ConnectToFulgent(sStrategyPath, False)
            ' Writes the filter expressions as scripts and compiles them, so that CalculateFilter
            ' can run them later.
            Compile(True)
            ' Cleared so that every reference symbol is uploaded again after a reload.
            mcolRefSymbols = New SortedList(Of String, Date)
            mbDirty = False
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Sub SaveSettings(sPath As String, bReSave As Boolean)
        Dim sNativeInfo As String = String.Empty
        Dim oIni As CIni

        Try
            oIni = New CIni(sPath, msUniqueID)
            goProcess.ProcessMajor = TL("Saving: %1: %2", IO.Path.GetFileNameWithoutExtension(sPath), msUniqueID)

            ' The date moves only when something changed since the last load or save, so saving an
            ' unchanged block keeps its old settings date.
            If mbDirty Then mdSettingsDate = Now()
            SaveINISettings(oIni)
            mbDirty = False
            oIni.Dispose()
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Forwards with no parameter or block delegates, so editing here never adds parameters.
    ''' </summary>
    Public Overrides Function EditSettings(sProfileName As String, sStrategyPath As String, delAddBlock As DelegateAddStrategyMakerBlock) As Boolean
        Dim sNativeInfo As String = String.Empty

        Try
            EditSettings = EditSettingsEx(sProfileName, sStrategyPath, Nothing, Nothing)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Overrides Function EditSettingsEx(sProfileName As String, sPath As String, delAddParam As DelegateAddStrategyFinderParameter, delAddBlock As DelegateAddStrategyMakerBlock) As Boolean
        Dim sNativeInfo As String = String.Empty
        Dim oFrm As frmBlockFulgentAI
        Dim bOK As Boolean
        Dim sVersion As String

        Try
            oFrm = New frmBlockFulgentAI

            Dim profilesUri As String = URL & "Profiles"

            ' Without a client, meaning LoadSettings never ran, the dialog is not shown. The form
            ' is disposed here because the Finally below does not yet cover it.
            If moWebClient Is Nothing Then
                oFrm.Dispose()
                Return False
            End If
            Try
                ' The Profiles request serves as a reachability check: if the service is down it
                ' throws, the inner Catch logs the error, and the dialog is never opened.
                sVersion = moWebClient.DownloadString(New Uri(profilesUri))
                sVersion = sVersion.Substring(1, sVersion.Length - 2)

                If Split(sVersion, "|") Is Nothing Then
                    Return False
                End If

                oFrm.Initialize(msStrategy, msUniqueID, mlistProfiles, mlistEnableExperts, msProfile, mnSignalRating, msLongFilter, msShortFilter, msIndex, msVolatility, msBenchmark, mbTrain)

                ' Only OK copies the dialog's values back. Cancel leaves every field unchanged and
                ' the block not dirtied by this edit.
                bOK = (oFrm.ShowDialog = DialogResult.OK)
                If bOK Then
                    GetValuesFromUI(oFrm)
                    mbDirty = True
                End If
            Catch ex As Exception
                Log(ex.Message)
                Return False
            Finally
                ' Runs on each exit from the inner Try, including its early Return statements, so
                ' the form is always disposed.
                oFrm.Dispose()
            End Try

            Return bOK
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Takes a snapshot of the settings before and after reading the form and compares them, so an
    ''' edit that changes nothing does not on its own mark the block dirty.
    ''' </summary>
    Friend Sub GetValuesFromUI(oFrm As frmBlockFulgentAI)
        Dim oIniOld As CIni
        Dim oIniNew As CIni

        oIniOld = New CIni
        oIniNew = New CIni

        SaveINISettings(oIniOld)

        oFrm.GetValues(msProfile, mlistEnableExperts, mnSignalRating, msLongFilter, msShortFilter, msIndex, msVolatility, msBenchmark, mbTrain)

        SaveINISettings(oIniNew)

        'If there is a difference, set mbDirty to True so we resave
        mbDirty = mbDirty Or (oIniNew.CompareTo(oIniOld) <> 0)

    End Sub

    ''' <summary>
    ''' Returns True when there was nothing to compile or when compiling produced no message text.
    ''' With bSaveScripts False, no script is written, so nothing is compiled and the result is
    ''' True.
    ''' </summary>
    Public Function Compile(bSaveScripts As Boolean) As Boolean
        Dim sRes As String
        Dim bCompile As Boolean
        Dim sNativeInfo As String = String.Empty

        Try
            If bSaveScripts Then
                ' A filter expression becomes a one-line script, for example "Close > Open" is
                ' saved as "Return Close > Open", under a name made from the strategy, the block
                ' id and a Long or Short suffix.
                If Not (msLongFilter Is Nothing) AndAlso (msLongFilter.Length > 0) Then
                    CIDE.SaveScript(enumVBAScriptType.enuFilter, msStrategy, CIDE.ScriptNameFix(msStrategy & "_" & msUniqueID & "_FulgentFilterLong"), "Return " & msLongFilter, True)
                    bCompile = True
                End If
                If Not (msShortFilter Is Nothing) AndAlso (msShortFilter.Length > 0) Then
                    CIDE.SaveScript(enumVBAScriptType.enuFilter, msStrategy, CIDE.ScriptNameFix(msStrategy & "_" & msUniqueID & "_FulgentFilterShort"), "Return " & msShortFilter, True)
                    bCompile = True
                End If
            End If

            If bCompile Then
                CIDE.GetInstance.Compile(enuVBACompileProject.enuCompileUserDefined, msStrategy, False, False, False, True, Nothing, sRes)

                ' Any non-blank compiler output counts as failure. The scripts named in the error
                ' text are deleted, and the result is False.
                If ((Not sRes Is Nothing) AndAlso (sRes.Trim.Length > 0)) Then
                    CIDE.DeleteFailedScripts(CIDE.GetFailedFileVBAErrorMsg(sRes), enumVBAScriptType.enuFilter, msStrategy)
                    Compile = False
                    Exit Function
                End If
            End If

            Compile = True
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Overrides Sub DeleteSettings(sPath As String)
        Dim sNativeInfo As String = String.Empty

        Try
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Sub SetTimeFrames(nNumPCs As Short, ByRef anPeriodicity() As enuPeriodicity, ByRef anCompression() As Short)
        Dim sNativeInfo As String = String.Empty
        Dim oPC As CPeriod

        Try
            ' One entry per periodicity and compression pair, keyed by CPeriod. A pair given twice
            ' makes Add throw.
            mcolTimeframes = New SortedList(New CPeriod, nNumPCs)
            With mcolTimeframes
                For nPC As Integer = 0 To nNumPCs - 1
                    oPC = New CPeriod(anPeriodicity.GetValue(nPC), anCompression.GetValue(nPC))
                    .Add(oPC, oPC)
                Next
            End With
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Sub GetParameterList(colList As SortedList)
        Dim sNativeInfo As String = String.Empty

        Try
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Sub SetParameters(colList As SortedList, bResetTraining As Boolean)
        Dim sNativeInfo As String = String.Empty

        Try
            ' Only the settings date moves here, which marks the settings as changed for whatever
            ' compares that date.
            mdSettingsDate = Now
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Sub SetBlocks(sBaseStrategy As String, asBaseUniqueID() As String, asStrategy() As String, asUniqueID() As String, nIndex As Integer, bSaveSettings As Boolean)
        Dim sNativeInfo As String = String.Empty

        Try
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Sub Analyze(oDP As CNSDPBase, nPeriodicity As enuPeriodicity, _
      nCompression As Short, lStartRec As Integer, lNumRec As Integer, bOptimize As Boolean, _
      ByRef tSettings As TypeAnalyzeSettings, oSymbol As INSSymbol, _
      oResult As CVotingResultBase, ByRef oSignals As CVotingSignalsBase, _
      ByRef anScoreLong() As Short, ByRef anScoreShort() As Short)

        Dim sNativeInfo As String = String.Empty

        Try
            With tSettings
                Select Case .nPass
                    Case enuNeuralNetworkPass.enuCollectData, _
                    enuNeuralNetworkPass.enuCollectData
                        ' Each new collection run starts with an empty reference-symbol cache, so
                        ' every reference series is uploaded again for training.
                        mcolRefSymbols = New SortedList(Of String, Date)
                    Case enuNeuralNetworkPass.enuCollectDataInitialize
                        CollectData(oDP)
                    Case enuNeuralNetworkPass.enuTrain
                        ' Training runs once: the flag is cleared and written straight back to the
                        ' strategy path, so Trainable reports none afterwards.
                        mbTrain = False
                        SaveSettings(msPath, False)
                    Case enuNeuralNetworkPass.enuAnalyze
                        AnalyzePC(oDP, lStartRec, lNumRec, oSignals, tSettings)
                End Select
            End With
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Sub Plot(sUniqueID As String, sName As String, oDP As CNSDPBase, nPeriodicity As enuPeriodicity, nCompression As Short, nStartRec As Integer, nNumRec As Integer, oSymbol As INSSymbol, oResult As CVotingResultBase, oSignals As CVotingSignalsBase, oPlot As CSystemPlotExBase, oDisplaySettings As INSDisplaySettings, ByRef tSettings As TypeAnalyzeSettings)
        Dim sNativeInfo As String = String.Empty

        Try
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Sub ClickTrack(nButton As Short, nShift As Short, sUniqueID As String, oDP As CNSDPBase, oResult As CVotingResultBase, oSignals As CVotingSignalsBase, nPeriodicity As enuPeriodicity, nCompression As Short, ByRef tSettings As TypeAnalyzeSettings, sName As String, nType As enuTrackType)
        Dim sNativeInfo As String = String.Empty

        Try
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Sub ClickVote(nButton As Short, nShift As Short, sStrategyID As String, sBlockID As String, oDP As CNSDPBase, oResult As CVotingResultBase, oSignals As CVotingSignalsBase, ByRef tSettings As TypeAnalyzeSettings, oSymbol As INSSymbol, nPeriodicity As enuPeriodicity, nCompression As Short, lRec As Integer, sStrategyPath As String)
        Dim sNativeInfo As String = String.Empty

        Try
            ' Dispatch depends on the mouse button and the shift state. Any other button or shift
            ' combination does nothing.
            If nButton = 1 And nShift = 0 Then
                DoAssistant()
            ElseIf nButton = 1 And nShift = 1 Then
                DoVoteProbe()
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Private Sub ConnectToFulgent(sPath As String, bSilent As Boolean)
        Dim sRequestParameter As String
        Dim connectUri As String = URL & "Connect/0/{0}/{1}"
        Dim sProfileString As String
        Dim sProfiles() As String
        Dim sExpertString As String
        Dim sExperts() As String
        Dim profilesUri As String = URL & "Profiles"
        Dim profileUri As String = URL & "Strategies/{0}"

        If moWebClient Is Nothing Then
            ' The client is created on the first connect and reused for every later request, so
            ' they all share the same timeout.
            moWebClient = New CTimeoutWebClient
        End If

        Dim sPrefix As String
        Dim oIni As CIni = Nothing
        Dim sError As String

        Try
            ' The reply's contents between its first and last character are parsed as the client
            ' id. If they are not a number, TryParse leaves mnClientID at 0, which makes AnalyzePC
            ' reconnect.
            connectUri = String.Format(connectUri, 1, "1.0")
            sRequestParameter = moWebClient.DownloadString(New Uri(connectUri))
            ' Service replies are trimmed by their first and last character before use: a
            ' five-character reply keeps its middle three. A reply shorter than two characters
            ' makes Substring throw, which the Catch below handles.
            sRequestParameter = sRequestParameter.Substring(1, sRequestParameter.Length - 2)

            Integer.TryParse(sRequestParameter, mnClientID)

            sProfileString = moWebClient.DownloadString(New Uri(profilesUri))
            sProfileString = sProfileString.Substring(1, sProfileString.Length - 2)

            sProfiles = Split(sProfileString, "|")

            ' Both lists are replaced before the profile list is checked, so a failed or partial
            ' connect leaves them empty or partly filled rather than holding old entries.
            mlistProfiles = New SortedList(Of String, String())
            mlistEnableExperts = New SortedList(Of String, Boolean)

            If sProfiles Is Nothing Then
                Exit Sub
            End If

            If sProfiles.Length = 0 Then
                Exit Sub
            End If

            ' With no profile saved yet, the first profile the service lists becomes the current
            ' one.
            If msProfile.Length = 0 Then
                msProfile = sProfiles(0)
            End If

            oIni = New CIni(sPath, msUniqueID)

            For Each sProfile As String In sProfiles
                sExpertString = moWebClient.DownloadString(New Uri(String.Format(profileUri, sProfile)))
                sExpertString = sExpertString.Substring(1, sExpertString.Length - 2)

                sExperts = Split(sExpertString, "|")
                mlistProfiles.Add(sProfile, sExperts)

                For Each sExpert As String In sExperts
                    If sExpert.Length > 0 Then
                        sPrefix = sProfile & "_" & sExpert
                        ' For example, profile P1 with the reply "12|7" gives the keys P1_12 and
                        ' P1_7. Each key's flag is read from the Fulgent section of the strategy's
                        ' store and defaults to enabled. A profile name listed twice makes Add
                        ' throw, which ends in the catch.
                        mlistEnableExperts.Add(sPrefix, oIni.LoadData("Fulgent", sPrefix, True))
                    End If
                Next
            Next

        Catch ex As Exception

            ' Callers that pass bSilent only get the log entry. The dialog appears only when the
            ' user's own LoadSettings call fails.
            sError = "Could not connect to Fulgent." & vbCrLf & "Please ensure that the Fulgent AI app is running."
            If Not bSilent Then MessageBox.Show(sError, "Fulgent AI Connection Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Log(ex.Message)
        Finally
            ' Also runs when the Exit Sub statements above leave early, so the store is always
            ' released.
            If oIni IsNot Nothing Then oIni.Dispose()
        End Try
    End Sub

    Private Sub LoadReferenceSymbols(oDP As CNSDPBase, bForTrain As Boolean)
        Dim nIndexSym As Integer
        Dim oRefDP As CNSDPBase
        Dim sNeuralString As String
        Dim sSymbol As String
        Dim sKey As String
        Dim sRefUploadString As String

        If moWebClient Is Nothing Then Exit Sub
        If msProfile.Length = 0 Then Exit Sub

        ' The three reference series are the index, the volatility symbol and the benchmark, each
        ' fetched at the same periodicity and compression as the analyzed data.
        For nIndexSym = 1 To 3
            Select Case nIndexSym
                Case 1 : sSymbol = msIndex
                Case 2 : sSymbol = msVolatility
                Case 3 : sSymbol = msBenchmark
            End Select

            sRefUploadString = URL & "UsingSymbol/{0}/{1}/{2}/{3}/{4}/{5}/{6}/{7}/{8}"
            sKey = sSymbol & ";" & oDP.Periodicity & ";" & oDP.Compression

            Try
                oRefDP = oDP.GetDPEx(sSymbol, String.Empty, String.Empty, enuSymbolType.enuSymbolTypeNotSet, oDP.Periodicity, oDP.Compression)

                If oRefDP Is Nothing Then Continue For

                ' Skips the upload when this series was already sent and its last bar date has not
                ' changed since.
                If mcolRefSymbols.ContainsKey(sKey) AndAlso (mcolRefSymbols.Item(sKey) = oRefDP.Date(oRefDP.NumRec - 1)) Then Continue For

                ' The last path value is 1 for a training upload and 0 otherwise, because a
                ' Boolean True converts to -1 in VB. The record range sent is that of the analyzed
                ' data, not of the reference data.
                sRefUploadString = String.Format(sRefUploadString, mnClientID.ToString, sSymbol, msProfile, "ALL", CInt(oDP.Periodicity), CInt(oDP.Compression), 0, oDP.NumRec - 1, -CInt(bForTrain))

                sNeuralString = FormatData(oRefDP)

                moWebClient.UploadString(New Uri(sRefUploadString), sNeuralString)

                ' The cache is updated only after a successful upload, so a series whose upload
                ' failed is tried again on the next call.
                If mcolRefSymbols.ContainsKey(sKey) Then
                    mcolRefSymbols.Item(sKey) = oRefDP.Date(oRefDP.NumRec - 1)
                Else
                    mcolRefSymbols.Add(sKey, oRefDP.Date(oRefDP.NumRec - 1))
                End If
            Catch ex As Exception
                Log(ex.Message)
            End Try
        Next
    End Sub

    Private Function CalculateFilter(bLong As Boolean, oDP As COTDPBase, ByRef abFilterData() As Boolean) As Boolean
        Dim oIndicatorLib As CIndicatorLib
        Dim oVBAFunc As CVBAFuncBool
        Dim sName As String
        Dim abArrayVBA() As Short
        Dim abArray() As Short
        Dim bDraw As Boolean

        oIndicatorLib = New CIndicatorLib
        sName = IIf(bLong, "Long", "Short")
        ' Looks up the compiled script by the same strategy, block id and Long or Short naming
        ' that Compile used when it saved the script.
        oVBAFunc = New CVBAFuncBool(CIDE.ScriptNameFix(msStrategy & "_" & msUniqueID & "_FulgentFilter") & sName)
        If oVBAFunc Is Nothing Then Return False

        ' Evaluates the script over every record. abFilterData receives one Boolean per record,
        ' indexed like the data.
        bDraw = oVBAFunc.GetBooleanData(oDP, 0, oDP.NumRec - 1, oIndicatorLib, abArrayVBA, abArray, abFilterData)
        oVBAFunc.Dispose()

        ' A script that reports nothing to draw, or that yields no values, counts as no filter,
        ' and the caller then uploads nothing.
        If Not bDraw Then Return False

        If abFilterData Is Nothing Then Return False
        If abFilterData.Length = 0 Then Return False

        Return True
    End Function

    Private Sub CollectData(oDP As CNSDPBase)
        Dim sNeuralString As String
        Dim trainDataUri As String = URL & "TrainData/{0}/{1}/{2}/{3}/{4}/{5}/{6}/{7}"
        Dim userFilterFormat As String = URL & "UserFilter/{0}/{1}/{2}/{3}/{4}/{5}/{6}/{7}/{8}/{9}/{10}/1"
        Dim userFilterUri As String

        ' Training data is sent only when training is switched on, a profile is chosen and a
        ' client exists.
        If (Not mbTrain OrElse msProfile.Length = 0 OrElse moWebClient Is Nothing) Then Exit Sub

        ' Reference series go first, flagged for training, so the service has them before the
        ' symbol's own data.
        LoadReferenceSymbols(oDP, True)

        Try
            If (msLongFilter.Trim.Length > 0) Then
                ' Longs are sent with direction 1 and shorts with -1. The final path segment is 1
                ' here, while AnalyzePC uses 0.
                userFilterUri = String.Format(userFilterFormat, mnClientID.ToString, "UserFilterLongs", oDP.Symbol, msProfile, "ALL", -1, 1, CInt(oDP.Periodicity), CInt(oDP.Compression), 0, oDP.NumRec - 1)
                sNeuralString = FormatFilter(oDP, True)

                ' FormatFilter returns an empty string when the script gave no values, and in that
                ' case the upload is skipped.
                If sNeuralString.Length > 0 Then
                    moWebClient.UploadString(New Uri(userFilterUri), sNeuralString)
                End If
            End If

            If (msShortFilter.Trim.Length > 0) Then
                userFilterUri = String.Format(userFilterFormat, mnClientID.ToString, "UserFilterShorts", oDP.Symbol, msProfile, "ALL", -1, -1, CInt(oDP.Periodicity), CInt(oDP.Compression), 0, oDP.NumRec - 1)
                sNeuralString = FormatFilter(oDP, False)

                If sNeuralString.Length > 0 Then
                    moWebClient.UploadString(New Uri(userFilterUri), sNeuralString)
                End If
            End If

            ' The bars travel as the request body, and the path names the client, symbol, profile,
            ' period and record range 0 to NumRec - 1.
            trainDataUri = String.Format(trainDataUri, mnClientID.ToString, oDP.Symbol, msProfile, "ALL", CInt(oDP.Periodicity), CInt(oDP.Compression), 0, oDP.NumRec - 1)
            sNeuralString = FormatData(oDP)

            moWebClient.UploadString(New Uri(trainDataUri), sNeuralString)
        Catch ex As Exception
            Log(ex.Message)
        End Try
    End Sub

    Private Sub AnalyzePC(oDP As CNSDPBase, nStartRec As Integer, nNumRec As Integer, oSignals As CVotingSignalsBase, ByRef tSettings As TypeAnalyzeSettings)
        Dim oPC As CPeriod
        Dim sRequestParameter As String
        Dim sRiskRequestString As String
        Dim sSourceRequestString As String
        Dim sFormatedData As String
        Dim sFilteredData As String
        Dim vsRequestResult() As String
        Dim vsSourceRequestResult() As String
        Dim vsSymbolRequestResult() As String
        Dim bError As Boolean
        Dim naVotedRec() As Integer
        Dim nNumSignals As Integer
        Dim naVotedSig() As Integer
        Dim nScoreLong() As Short
        Dim nRec As Integer
        Dim sBar As String
        Dim statusUri As String = URL & "Status"
        Dim signalsUri As String = URL & "Signals/{0}/{1}/{2}/ALL/{3}/{4}/{5}/{6}/0"
        Dim signalsSourcesUri As String = URL & "SignalsSources/{0}/{1}/{2}/ALL/{3}/{4}/{5}"
        Dim statisticUri As String = URL & "Statistic/{0}/{1}/{2}/ALL/{3}/{4}/{5}/{6}"
        Dim userFilterUri As String = URL & "UserFilter/{0}/{1}/{2}/{3}/{4}/{5}/{6}/{7}/{8}/{9}/{10}/0"

        oPC = New CPeriod(oDP.Periodicity, oDP.Compression)

        ' Without a signals object or a client, nothing can be voted, so no request is made.
        If oSignals Is Nothing Then Exit Sub

        If moWebClient Is Nothing Then Exit Sub

        Try
            ' The Status request is a health check. If it fails, or no client id was ever
            ' obtained, the block reconnects silently and then goes on with the same client.
            moWebClient.DownloadString(New Uri(statusUri))
        Catch ex As Exception
            bError = True
        Finally
            If bError OrElse mnClientID = 0 Then
                ConnectToFulgent(msPath, True)
            End If
        End Try

        Try
            LoadReferenceSymbols(oDP, False)

            If (msLongFilter.Trim.Length > 0) Then
                userFilterUri = String.Format(userFilterUri, mnClientID.ToString, "UserFilterLongs", oDP.Symbol, msProfile, "ALL", -1, 1, CInt(oDP.Periodicity), CInt(oDP.Compression), 0, oDP.NumRec - 1)
                sFilteredData = ""

                If sFilteredData.Length > 0 Then
                    moWebClient.UploadString(New Uri(userFilterUri), sFilteredData)
                End If
            End If

            If (msShortFilter.Trim.Length > 0) Then
                userFilterUri = String.Format(userFilterUri, mnClientID.ToString, "UserFilterShorts", oDP.Symbol, msProfile, "ALL", -1, -1, CInt(oDP.Periodicity), CInt(oDP.Compression), 0, oDP.NumRec - 1)
                sFilteredData = ""

                If sFilteredData.Length > 0 Then
                    moWebClient.UploadString(New Uri(userFilterUri), sFilteredData)
                End If
            End If

            signalsUri = String.Format(signalsUri, mnClientID.ToString, oDP.Symbol, msProfile, CInt(oDP.Periodicity), CInt(oDP.Compression), 0, oDP.NumRec - 1)
            sFormatedData = FormatData(oDP)

            ' The bars are posted, and the reply is the per-bar signal codes between the wrapping
            ' characters, separated by "|".
            sRequestParameter = moWebClient.UploadString(New Uri(signalsUri), sFormatedData)
            sRequestParameter = sRequestParameter.Substring(1, sRequestParameter.Length - 2)

            ' A reply made only of separators, such as "||", carries no signals, so no vote line
            ' is set.
            If sRequestParameter.Replace("|", "").Length = 0 Then Exit Sub

            vsRequestResult = Split(sRequestParameter, "|")

            If vsRequestResult Is Nothing Then Exit Sub

            signalsSourcesUri = String.Format(signalsSourcesUri, mnClientID.ToString, oDP.Symbol, msProfile, CInt(oDP.Periodicity), CInt(oDP.Compression), oDP.NumRec)
            ' The sources reply gives the expert behind each bar's signal, and the statistic reply
            ' gives each bar's rating. Both are read at the same bar index as the signals.
            sSourceRequestString = moWebClient.DownloadString(New Uri(signalsSourcesUri))
            sSourceRequestString = sSourceRequestString.Substring(1, sSourceRequestString.Length - 2)
            vsSourceRequestResult = Split(sSourceRequestString, "|")

            statisticUri = String.Format(statisticUri, mnClientID.ToString, oDP.Symbol, msProfile, CInt(oDP.Periodicity), CInt(oDP.Compression), oDP.NumRec, 2)
            sRiskRequestString = moWebClient.DownloadString(New Uri(statisticUri))
            sRiskRequestString = sRiskRequestString.Substring(1, sRiskRequestString.Length - 2)
            vsSymbolRequestResult = Split(sRiskRequestString, "|")


            For nRec = 0 To oDP.NumRec - 1
                ' Bars beyond the length of the signals reply are ignored. If the sources or
                ' ratings reply is shorter than the signals reply, indexing it throws, and the
                ' catch logs the error without setting a vote line.
                If nRec >= vsRequestResult.Length Then Exit For
                If ExpertEnabled(vsSourceRequestResult(nRec)) = True AndAlso PassRating(vsSymbolRequestResult(nRec)) = True Then
                    sBar = vsRequestResult(nRec)
                    ' The codes map as follows: 1 long, -1 short, 2 and -2 exit, 5 exit then long,
                    ' -5 exit then short; any other code adds nothing. For example, "0|1|0|-5"
                    ' gives a long on bar 1 and an exit plus a short on bar 3, three signals in
                    ' all.
                    Select Case sBar
                        Case "1"
                            AddSignal(nRec, enuSignals.enuSignalsLong, naVotedRec, naVotedSig, nNumSignals)
                        Case "-1"
                            AddSignal(nRec, enuSignals.enuSignalsShort, naVotedRec, naVotedSig, nNumSignals)
                        Case "2", "-2"
                            AddSignal(nRec, enuSignals.enuSignalsExit, naVotedRec, naVotedSig, nNumSignals)
                        Case "5" 'Long Entry + Exit 
                            ' The exit is added before the entry on the same bar, so the vote line
                            ' closes the old position first and then opens the reversal.
                            AddSignal(nRec, enuSignals.enuSignalsExit, naVotedRec, naVotedSig, nNumSignals)
                            AddSignal(nRec, enuSignals.enuSignalsLong, naVotedRec, naVotedSig, nNumSignals)
                        Case "-5" 'Short Entry + Exit 
                            AddSignal(nRec, enuSignals.enuSignalsExit, naVotedRec, naVotedSig, nNumSignals)
                            AddSignal(nRec, enuSignals.enuSignalsShort, naVotedRec, naVotedSig, nNumSignals)
                    End Select
                End If
            Next

            If nNumSignals = 0 Then Exit Sub

            ' A zeroed score array with one element per record is passed as both the long and the
            ' short score.
            ReDim nScoreLong(oDP.NumRec - 1)
            oSignals.SetVoteLine(oPC.Periodicity, oPC.Compression, oDP.NumRec, nNumSignals, naVotedSig, naVotedRec, Nothing, nScoreLong, nScoreLong)
        Catch ex As Exception
            Log(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' For example, a rating of 72.5 passes with enu70 and fails with enu75. An empty or
    ''' non-numeric rating, or a rating setting outside the five members, never passes.
    ''' </summary>
    Private Function PassRating(sRating As String) As Boolean
        Dim nRating As Single

        If sRating.Length = 0 Then Return False
        If Not IsNumeric(sRating) Then Return False
        nRating = CSng(sRating)

        Select Case mnSignalRating
            Case enuSignalRating.enu65 : Return nRating >= 65
            Case enuSignalRating.enu70 : Return nRating >= 70
            Case enuSignalRating.enu75 : Return nRating >= 75
            Case enuSignalRating.enu80 : Return nRating >= 80
            Case enuSignalRating.enu85 : Return nRating >= 85
        End Select

        Return False
    End Function

    ''' <summary>
    ''' The source must be numeric. The first key of the current profile whose expert part begins
    ''' with that source decides the result, and if no key matches, the signal is dropped.
    ''' </summary>
    Private Function ExpertEnabled(sSource As String) As Boolean
        Dim sName As String
        Dim sPrefix As String

        If sSource.Length = 0 Then Return False
        If Not IsNumeric(sSource) Then Return False

        ' Every key is built as profile_expert in ConnectToFulgent, so the current profile's
        ' keys start with its name followed by an underscore.
        sPrefix = msProfile & "_"
        For nIndex As Integer = 0 To mlistEnableExperts.Keys.Count - 1
            ' Keys are scanned in the list's sorted order, so with only P1_12 and P1_7 present, a
            ' source of 1 matches P1_12.
            sName = mlistEnableExperts.Keys.Item(nIndex)

            If sName.StartsWith(sPrefix, StringComparison.Ordinal) AndAlso (sName.Substring(sPrefix.Length).StartsWith(sSource)) Then
                Return mlistEnableExperts.Item(sName)
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' One line per bar, ending in a line feed: the date as yyyy.MM.dd HH:mm:ss, then open, high,
    ''' low, close and volume, all separated by "|". Numbers use ToString with the current culture.
    ''' </summary>
    Private Function FormatData(oDP As CNSDPBase) As String
        Dim oBuilder As StringBuilder

        oBuilder = New StringBuilder

        For nRec As Integer = 0 To oDP.NumRec - 1
            oBuilder.Append(String.Format("{0}|{1}|{2}|{3}|{4}|{5}", _
                                          oDP.Date(nRec).ToString("yyyy.MM.dd HH:mm:ss"), _
                                          oDP.Open(nRec).ToString, _
                                          oDP.High(nRec).ToString, _
                                          oDP.Low(nRec).ToString, _
                                          oDP.Close(nRec).ToString, _
                                          oDP.Volume(nRec).ToString _
                                          ))

            oBuilder.Append(Chr(10))
        Next

        Return oBuilder.ToString
    End Function

    Private Function FormatFilter(oDP As CNSDPBase, bLong As Boolean) As String
        Dim bFilterData() As Boolean
        Dim nDest As Integer
        Dim oBuilder As StringBuilder

        oBuilder = New StringBuilder

        ' No usable filter result gives an empty string, which CollectData treats as "skip the
        ' upload".
        If Not CalculateFilter(bLong, oDP, bFilterData) Then
            Return ""
        End If

        For nRec As Integer = 0 To oDP.NumRec - 1
            ' Each bar is mapped by its date to an index into the filter values, and bars whose
            ' index falls outside the filter array are left out.
            nDest = oDP.FindRecordByDate(oDP.Date(nRec))
            If nDest < 0 OrElse nDest >= bFilterData.Length Then Continue For

            oBuilder.Append(String.Format("{0}|{1}", _
                                          oDP.Date(nRec).ToString("yyyy.MM.dd HH:mm:ss"), _
                                          (-CInt(bFilterData(nDest))).ToString _
                                          ))

            oBuilder.Append(Chr(10))
        Next

        Return oBuilder.ToString
    End Function

    ''' <summary>
    ''' Writes the same keys that ApplySettings reads, plus one flag per expert. The expert flags
    ''' are read back in ConnectToFulgent, not in ApplySettings. When mlistEnableExperts does not
    ''' exist, no expert flags are written.
    ''' </summary>
    Friend Sub SaveINISettings(oIni As CIni)
        oIni.SaveData("Fulgent", "Profile", msProfile)
        ' The rating is stored as its enum number, 1 through 5.
        oIni.SaveData("Fulgent", "SignalRating", mnSignalRating)
        oIni.SaveData("Fulgent", "LongFilter", msLongFilter)
        oIni.SaveData("Fulgent", "ShortFilter", msShortFilter)
        oIni.SaveData("Fulgent", "Index", msIndex)
        oIni.SaveData("Fulgent", "Volatility", msVolatility)
        oIni.SaveData("Fulgent", "Benchmark", msBenchmark)
        oIni.SaveData("Fulgent", "Train", mbTrain)

        If mlistEnableExperts IsNot Nothing Then
            For index As Integer = 0 To mlistEnableExperts.Count - 1
                oIni.SaveData("Fulgent", mlistEnableExperts.Keys(index), mlistEnableExperts.Values(index))
            Next
        End If
    End Sub

    Private Sub ApplySettings(oIni As CIni)
        ' Defaults apply where a key is missing: no profile, rating 1 (enu65), empty filters,
        ' $SPX, $VIX, SPY, and training off. The expert lists are left untouched.
        msProfile = oIni.LoadData("Fulgent", "Profile", "")
        mnSignalRating = oIni.LoadData("Fulgent", "SignalRating", 1)
        msLongFilter = oIni.LoadData("Fulgent", "LongFilter", "")
        msShortFilter = oIni.LoadData("Fulgent", "ShortFilter", "")
        msIndex = oIni.LoadData("Fulgent", "Index", "$SPX")
        msVolatility = oIni.LoadData("Fulgent", "Volatility", "$VIX")
        msBenchmark = oIni.LoadData("Fulgent", "Benchmark", "SPY")
        mbTrain = oIni.LoadData("Fulgent", "Train", False)

        ' The 1970 default is the "never saved" sentinel that LoadSettings checks for.
        mdSettingsDate = oIni.LoadData("General", "SettingsDate", #1/1/1970#)

    End Sub

    ''' <summary>
    ''' Grows the two parallel arrays by one and writes the bar and signal at the current count. On
    ''' the first call the arrays are Nothing and the count is 0, which gives arrays of length 1.
    ''' </summary>
    Private Sub AddSignal(nRec As Integer, nSignal As enuSignals, ByRef anVotedRec() As Integer, ByRef anVotedSig() As Integer, ByRef nNumSig As Integer)
        ReDim Preserve anVotedRec(nNumSig)
        ReDim Preserve anVotedSig(nNumSig)

        anVotedRec(nNumSig) = nRec
        anVotedSig(nNumSig) = nSignal
        nNumSig = nNumSig + 1
    End Sub

    Private Sub AddOrder(bLong As Boolean, bExit As Boolean, nRec As Integer, dDate As Date, ByRef oOrder As COrderStrategy, ByRef atOrders() As COrderStrategy, ByRef nNumOrders As Integer)
        If bExit Then
            oOrder.nSigExitRec = nRec
            oOrder.nExitRec = nRec
            oOrder.SigExitDate = dDate
            oOrder.ExitDate = dDate
            atOrders(nNumOrders) = oOrder
            nNumOrders = nNumOrders + 1
        Else
            ReDim Preserve atOrders(nNumOrders)
            oOrder = New COrderStrategy
            oOrder.bMechanical = True
            oOrder.bLong = bLong
            oOrder.nSigEntryRec = nRec
            oOrder.nEntryRec = nRec
            oOrder.SigEntryDate = dDate
            oOrder.EntryDate = dDate
            atOrders(nNumOrders) = oOrder
        End If
    End Sub

    ''' <summary>
    ''' A web client whose requests give up after TIMEOUT when the service does not answer.
    ''' </summary>
    Private Class CTimeoutWebClient
        Inherits WebClient

        ''' <summary>
        ''' Every DownloadString and UploadString goes through this override, so the timeout covers
        ''' all of the block's service calls.
        ''' </summary>
        Protected Overrides Function GetWebRequest(address As Uri) As WebRequest
            GetWebRequest = MyBase.GetWebRequest(address)
            GetWebRequest.Timeout = TIMEOUT
        End Function
    End Class

    Private Sub DoAssistant()
        'Do nothing here
    End Sub

    Private Sub DoVoteProbe()
    End Sub

End Class
