' Runs a list of trading systems for one strategy block, giving each enabled system its own signal
' track and optionally tuning its numeric parameters first. Configuration lives in two per-block
' database tables plus ini values. LoadSettings syncs the tables with the installed system catalog
' and loads them into mdtSystems and mdtParameters, joined by the "Systems" relation;
' ApplySettings then calls InitSystems to turn the rows into the TypeSystemInfo entries of
' mcolSystems. Analyze passes global optimization, then RunSystems picks parameters, generates
' signals over a warm-up window, applies stops and records statistics. mcolSystems must be rebuilt
' whenever table rows change.
Option Strict Off
Option Explicit On

Imports System.Runtime.Serialization
Imports System.Runtime.InteropServices
Imports C1.Win.C1TrueDBGrid

Imports EldeLin
Imports OST = OSVotingEngine.modSDK
Imports Utility = OSUtility.modUtilityMain
Imports System.Collections.Generic
Imports OSIndi
Imports OSStops

<Serializable()> _
Partial Public Class CBlockSystemTesting
    Inherits CStrategyBlockBase
    Implements ISerializable


#Region "   DECLARATIONS"

    ''' <summary>
    ''' Every connection in this block is built by appending a strategy file path to this prefix, so
    ''' Data Source has to stay the last key. LoadSettings adds the strategy password as a separate
    ''' argument, SetBlocks passes an empty one, and SaveSettings and DeleteSettings pass only the
    ''' path.
    ''' </summary>
    Private Const DB_CONNECTION_STRING_PREFIX As String = "Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source="

    ' Testing objects
    Private mcolSystems As Collection
    ''' <summary>
    ''' Indicator library given to CreateSignals in RunSystems and SystemOptimizator; Plot uses
    ''' modMain.goIndiLib instead.
    ''' </summary>
    Private moIndicators As CIndicatorLib
    ''' <summary>
    ''' Stop set passed by ApplySettings to ctlOptimizationMetrics.LoadSettings together with the
    ''' N-bar and NPP stops. RunSystems applies it to each system's signal array, OptimizeSystem
    ''' hands it to the optimizer, and the Stops property exposes its list.
    ''' </summary>
    Private moStops As CBlockStops

    'Settings
    Private msSymbol As String
    ''' <summary>
    ''' Signed offset whose sign matters: Description prints it with a plus or minus, and
    ''' NoOptimization treats values of zero or below differently from positive ones. Zero adds no
    ''' timeframe text to the description.
    ''' </summary>
    Private mnTimeframe As Integer
    ''' <summary>
    ''' Loaded from the ini with a default of 1; NoOptimization compares it with enuUsePreviousBar.
    ''' </summary>
    Private mnHigherTimeframesMethod As enuHigherTimeframesMethod

    ''' <summary>
    ''' One row per system, keyed by Name; column System holds the class key looked up in the system
    ''' catalog. Row order, set by LoadSystemsData, becomes the order of mcolSystems and so of the
    ''' tracks RunSystems adds.
    ''' </summary>
    Private mdtSystems As System.Data.DataTable
    ''' <summary>
    ''' One row per system parameter, keyed by Name and Parameter index. InitSystems and
    ''' NoOptimization read a system's child rows by position, so these rows must stay in parameter
    ''' index order under each name.
    ''' </summary>
    Private mdtParameters As System.Data.DataTable
    ''' <summary>
    ''' Data set holding the "Systems" relation from mdtSystems.Name to mdtParameters.Name.
    ''' GetChildRows("Systems") on a system row depends on it, so it is rebuilt with ConnectTables
    ''' whenever either table is replaced.
    ''' </summary>
    Private mdsData As System.Data.DataSet

    ''' <summary>
    ''' Stops handled through ctlOptimizationMetrics. NoOptimization reports the block as
    ''' optimizable when moStopNPP is enabled while mbReversingSignals is off.
    ''' </summary>
    Private moStopNBar As CStopBase
    Private moStopNPP As CStopBase
    Private mbReversingSignals As Boolean
    ''' <summary>
    ''' Metric the optimizer ranks parameter sets by; ApplySettings gives enuCalculationTypeHitRate
    ''' as its fallback, and OptimizeSystem passes it to both optimizer variants.
    ''' </summary>
    Private mnOptimizeBy As enuCalculationType

    'Confirmation
    Private mbUsedForConfirmation As Boolean 'This block is used for confirmation engine

    'Below informations is used when plotting systems in Graph Mode.
    Private msStrategyPath As String
    ''' <summary>
    ''' File name of the strategy without extension, set by LoadSettings, shown in progress messages
    ''' and passed to SaveResults.
    ''' </summary>
    Private msStrategyDisplayName As String
    ''' <summary>
    ''' Kept so the VBA script handlers can reload the block through LoadSettings with the same
    ''' password.
    ''' </summary>
    Private msStrategyPassWord As String

    ''' <summary>
    ''' Assigned to every signal collection before CreateSignals runs, in RunSystems,
    ''' SystemOptimizator and Plot; SetParameters can overwrite it through the "SignalDirection"
    ''' entry.
    ''' </summary>
    Private mnAcceptableSignals As CSignalsBase.enumAcceptableSignals
    ''' <summary>
    ''' True when at least one system added to mcolSystems by the last InitSystems run was enabled;
    ''' EnableSystemsByTerm does not update it.
    ''' </summary>
    Private mbHasSystemsEnabled As Boolean

#End Region


#Region "   ISerializable Implementation"

    ''' <summary>
    ''' A new block has no systems yet (LoadSettings fills the tables from the strategy), its
    ''' indicator library, and the stops and settings ApplySettings gives when nothing is stored.
    ''' </summary>
    Public Sub New()
        moIndicators = New CIndicatorLib
        mdtSystems = New System.Data.DataTable
        mdtParameters = New System.Data.DataTable

        ' ApplySettings also runs InitSystems; over the empty table just created this leaves
        ' mcolSystems as an empty collection, and the blank ini gives every setting its default.
        ApplySettings(New OSUtility.CIni)
        ' A block that has never been loaded is treated as changed.
        mbDirty = True
    End Sub

    ' This construtor takes care of loading the data from the serialization stream.
    Protected Sub New(ByVal oData As SerializationInfo, _
                    ByVal oContext As StreamingContext)
        ' Me.New runs first so the indicator library, stops and defaults exist before the stream
        ' values replace the tables and settings.
        Me.New()

        ' First get the general data
        mdtSystems = oData.GetValue("mdtSystems", GetType(System.Data.DataTable))
        mdtParameters = oData.GetValue("mdtParameters", GetType(System.Data.DataTable))

        ' The relation is rebuilt here because ApplySettings below calls InitSystems, which reads
        ' parameter rows through GetChildRows("Systems").
        mdsData = OSUtility.CADOConnection.ConnectTables("Systems", mdtSystems, "Name", mdtParameters, "Name")

        ' Get the data for legacy versions.
        mbUsedForConfirmation = oData.GetBoolean("mbUsedForConfirmation")

        ' Load the data from the ini file
        Dim oIni As OSUtility.CIni = oData.GetValue("oIni", GetType(OSUtility.CIni))
        ' Must follow the table restore: ApplySettings runs InitSystems over the deserialized rows
        ' and then reads the stored symbol, timeframe, stops and settings date from the ini.
        ApplySettings(oIni)

        ' The settings date is then reset to now, replacing the value ApplySettings read;
        ' RunSystems passes mdSettingsDate to NeedToOptimize.
        mbDirty = True
        mdSettingsDate = Now

    End Sub

    ' This method is called when serializing the object.
    <System.Security.Permissions.SecurityPermissionAttribute(System.Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)> _
    Protected Sub GetObjectData(ByVal oData As SerializationInfo, _
                                    ByVal oContext As StreamingContext) Implements ISerializable.GetObjectData

        ' Keys written here must match those read by the deserializing constructor. Settings go
        ' into a CIni through SaveINISettings, the same writer used when saving to the strategy
        ' file.
        Dim oIni As New OSUtility.CIni
        ' First save the variables
        oData.AddValue("mdtSystems", mdtSystems, GetType(System.Data.DataTable))
        oData.AddValue("mdtParameters", mdtParameters, GetType(System.Data.DataTable))
        oData.AddValue("mbUsedForConfirmation", mbUsedForConfirmation)

        ' Save the settings in a string.
        SaveINISettings(oIni)
        ' Save the string to the stream.
        oData.AddValue("oIni", oIni, GetType(OSUtility.CIni))
    End Sub

#End Region


#Region "   Help Methods"

    ''' <summary>
    ''' Per-system snapshot built by InitSystems from one row of mdtSystems and its parameter rows.
    ''' Because it is a Structure, each copy taken from mcolSystems has independent flag fields, but
    ''' the arrays are shared references, so writes into afOptParam through any copy reach the
    ''' stored entry.
    ''' </summary>
    Friend Structure TypeSystemInfo
        ''' <summary>
        ''' The catalog object from modSDK.gcolAllSystemObjects, not a copy, so RunSystems and
        ''' SystemOptimizator set parameters on the same instance.
        ''' </summary>
        Public ReadOnly oSystem As CSystemBase

        Public sName As String
        Public sDescription As String
        Public bEnabled As Boolean
        Public bAuthorized As Boolean
        Public bForce As Boolean
        Public bOptimize As Boolean

        ''' <summary>
        ''' Each array has NumParameters entries indexed by parameter position; text and choice
        ''' parameters, and every parameter of a system that is not compiled, keep 0 or False.
        ''' </summary>
        Public abOptimize() As Boolean
        Public afMinParam() As Single
        Public afMaxParam() As Single
        Public afIncParam() As Single
        ''' <summary>
        ''' Receives the optimizer's output in OptimizeSystem, which first seeds it with afDefParam.
        ''' </summary>
        Public afOptParam() As Single
        Public afDefParam() As Single

        Public Sub New(ByVal oSystem As CSystemBase)
            Me.oSystem = oSystem
        End Sub
    End Structure

    ''' <summary>
    ''' Builds a new list on every call, holding only enabled entries, in mcolSystems order.
    ''' </summary>
    Friend ReadOnly Property Systems() As List(Of CSystemBase)
        Get
            Dim colResult As New List(Of CSystemBase)
            Dim tSystemInfo As TypeSystemInfo

            'Loop through the systems and add the enabled ones
            For Each tSystemInfo In mcolSystems
                If tSystemInfo.bEnabled AndAlso tSystemInfo.oSystem IsNot Nothing Then _
                    colResult.Add(tSystemInfo.oSystem)
            Next

            Return colResult
        End Get
    End Property

    ''' <summary>
    ''' Exposes the list held by moStops.
    ''' </summary>
    Friend ReadOnly Property Stops() As List(Of EldeLin.CStopBase)
        Get
            Return moStops.Stops
        End Get
    End Property

#End Region


#Region "   Implementation of Base Methods"

    'Give a name to this user
    Public Overrides Function Name() As String
        Dim sNativeInfo As String = String.Empty
        Try
            ' Fixed block name; VBAScriptNotifyName returns it too.
            Name = "Systems"
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    'Provide a description
    Public Overrides Function Description() As String
        Dim nCount As Integer
        Dim tDataRow As System.Data.DataRow
        Dim sNativeInfo As String = String.Empty

        Try
            ' Fallback text, used when mdtSystems is missing or no row is enabled.
            Dim sResult As String = TL("%1 Systems", "0")
            Dim sSystems As String = ""
            Dim sParams As String = ""

            If mdtSystems Is Nothing Then
                Description = sResult
                Exit Function
            End If

            For Each tDataRow In mdtSystems.Rows
                ' Deleted rows are skipped because reading a field of a deleted DataRow raises an
                ' error.
                If tDataRow.RowState <> DataRowState.Deleted Then
                    If tDataRow("Enabled") Then
                        nCount += 1
                    End If
                End If
            Next
            ' Example: three enabled rows give "3 Systems"; exactly one gives that row's Name;
            ' none gives the fallback text.
            If nCount > 1 Then
                sSystems = TL("%1 Systems", nCount.ToString)
            ElseIf nCount = 1 Then
                For Each tDataRow In mdtSystems.Rows
                    If tDataRow.RowState <> DataRowState.Deleted Then
                        If tDataRow("Enabled") Then
                            sSystems = tDataRow("Name")
                            Exit For
                        End If
                    End If
                Next
            Else
                sSystems = sResult
            End If

            ' Passin in timeframe information
            If mnTimeframe <> 0 Then
                If Len(msSymbol) > 0 Then
                    sParams = ", "
                End If
                sParams &= TL("Current %1", IIf(mnTimeframe > 0, " +", " -") & Math.Abs(mnTimeframe).ToString)
            End If
            ' The symbol and timeframe go on a second line; with neither set that line stays
            ' empty.
            sSystems &= vbCrLf & msSymbol & sParams

            Description = sSystems

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Overrides Function LongDescription() As String
        Dim sNativeInfo As String = String.Empty
        Try
            LongDescription = "Performs System Testing generating signals for each individual system."
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Overrides ReadOnly Property Symbol() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Symbol = msSymbol
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get
    End Property

    Public Overrides ReadOnly Property Timeframe() As Integer
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Timeframe = mnTimeframe
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get
    End Property

    ''' <summary>
    ''' The block takes a single input connection.
    ''' </summary>
    Public Overrides ReadOnly Property AcceptsMultipleConnections() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                AcceptsMultipleConnections = False
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get
    End Property

    ''' <summary>
    ''' True because RunSystems adds one track per enabled system; the block casts no votes and has
    ''' no filters.
    ''' </summary>
    Public Overrides ReadOnly Property HasTracks() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                HasTracks = True
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get
    End Property

    Public Overrides ReadOnly Property HasVote() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                HasVote = False
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get
    End Property

    Public Overrides ReadOnly Property HasFilters() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                HasFilters = False
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get
    End Property

    Friend ReadOnly Property HasSystemsEnabled() As Boolean
        Get
            Return mbHasSystemsEnabled
        End Get
    End Property

#End Region


#Region "   Settings"

    ''' <summary>
    ''' Overload without an open database: passing Nothing for both makes the full overload open its
    ''' own connection from the path.
    ''' </summary>
    Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String)
        Dim sNativeInfo As String = String.Empty
        Try
            LoadSettings(sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, Nothing, Nothing)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Opens or reuses the strategy database, makes sure both tables exist with the expected
    ''' schema, syncs them with the installed systems, loads them into memory and applies the ini
    ''' settings. Any failure, including a schema mismatch raised by ValidateTables, is logged and
    ''' skips the remaining steps.
    ''' </summary>
    Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String, ByVal oDB As dao.Database, ByVal oADOConn As System.Data.OleDb.OleDbConnection)
        Dim sNativeInfo As String = String.Empty
        Dim oDBConnection As OSUtility.CADOConnection = Nothing
        Try
            'Store for later
            If oDB Is Nothing Or oADOConn Is Nothing Then
                msStrategyPath = sStrategyPath
            Else
                msStrategyPath = oDB.Name
            End If
            msStrategyPassWord = sStrategyPassWord
            'To handle the display name for the Systems tabs
            msStrategyDisplayName = System.IO.Path.GetFileNameWithoutExtension(msStrategyPath)
            EldeLin.modMain.goProcess.ProcessMajor = TL("Loading: %1: %2", msStrategyDisplayName, msUniqueID)

            ' Settings are read from the ini section of this block's unique id inside the strategy
            ' file.
            Dim oIni As New OSUtility.CIni(msStrategyPath, msUniqueID, sStrategyPassWord, oDB)

            If oDB Is Nothing Or oADOConn Is Nothing Then
                oDBConnection = New OSUtility.CADOConnection(DB_CONNECTION_STRING_PREFIX & msStrategyPath, sStrategyPassWord)
            Else
                oDBConnection = New OSUtility.CADOConnection(oADOConn)
            End If

            ' A supplied connection may already be open, so Open is called only when it is closed.
            If oDBConnection.State = ConnectionState.Closed Then oDBConnection.Open()


            'Create all tables in database
            Dim bNewlyCreating As Boolean
            ' True only when the _Systems table had to be created, which tells UpdateSystems to
            ' populate it from the whole catalog.
            bNewlyCreating = CreateAllTables(oDBConnection)

            ' Add a consistency check for non new tables here.
            ValidateTables(oDBConnection)

            Dim bDirty As Boolean
            ' True when syncing removed an enabled system, deleted orphan parameter rows or
            ' re-added parameters; adding missing systems alone does not set it for an existing
            ' table. The SettingsDate then stored reaches mdSettingsDate through ApplySettings.
            bDirty = UpdateSystems(oDBConnection, bNewlyCreating)

            'If UpdateSystems returns true then thre DB was changed...
            If bDirty Then oIni.SaveData("General", "SettingsDate", Now)

            ' Loaded after syncing so the in-memory tables include rows just removed or added.
            LoadSystemsData(oDBConnection)

            ' The connection can be closed before ApplySettings because InitSystems works only on
            ' the loaded tables.
            oDBConnection.Close()
            oDBConnection.Dispose()
            oDBConnection = Nothing

            ApplySettings(oIni)

            ' #1/1/1970# is the default ApplySettings returns when no SettingsDate is stored; the
            ' first load stamps the current time and writes it back.
            If mdSettingsDate = #1/1/1970# Then
                mdSettingsDate = Now
                oIni.SaveData("General", "SettingsDate", mdSettingsDate)
            End If

            oIni.Dispose()
            ' Memory now matches storage.
            mbDirty = False
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally
            ' Covers the failure path; after success oDBConnection is already Nothing.
            If oDBConnection IsNot Nothing Then oDBConnection.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Writes both tables and the ini to the strategy file at sPath. With bReSave the tables are
    ''' created first if missing and passed through CopyAdd, and memory is not reloaded; otherwise
    ''' the tables are written as they are, reloaded with LoadSystemsData, and ApplySettings
    ''' rebuilds mcolSystems from the reloaded rows.
    ''' </summary>
    Public Overrides Sub SaveSettings(ByVal sPath As String, ByVal bReSave As Boolean)

        Dim oIni As OSUtility.CIni
        Dim oDBConn As OSUtility.CADOConnection
        Dim sSQL As String
        Dim sNativeInfo As String = String.Empty

        Try
            oIni = New OSUtility.CIni(sPath, msUniqueID)
            oDBConn = New OSUtility.CADOConnection(DB_CONNECTION_STRING_PREFIX & sPath)

            EldeLin.modMain.goProcess.ProcessMajor = TL("Saving: %1: %2", System.IO.Path.GetFileNameWithoutExtension(sPath), msUniqueID)

            ' The settings date moves only when the block changed, so an unchanged save keeps the
            ' date that RunSystems compares in NeedToOptimize.
            If mbDirty Then
                mdSettingsDate = Now
            End If

            If bReSave Then

                ' We wanna create here things before we update, so that if this is a new
                ' strategy, all the tables have been created.
                oDBConn.Open()
                CreateAllTables(oDBConn)
                oDBConn.Close()

                ' The select text names the table and row order the update works against.
                sSQL = "SELECT * FROM [" & msUniqueID & "_Systems] ORDER BY Name ASC"
                oDBConn.Update(OSUtility.CADOConnection.CopyAdd(mdtSystems), sSQL)

                sSQL = "SELECT * FROM [" & msUniqueID & "_Parameters] ORDER BY Name ASC"
                oDBConn.Update(OSUtility.CADOConnection.CopyAdd(mdtParameters), sSQL)

                SaveINISettings(oIni)
            Else
                sSQL = "SELECT * FROM [" & msUniqueID & "_Systems] ORDER BY Name ASC"
                oDBConn.Update(mdtSystems, sSQL)

                sSQL = "SELECT * FROM [" & msUniqueID & "_Parameters] ORDER BY Name ASC"
                oDBConn.Update(mdtParameters, sSQL)

                ' Reloading after the update brings back the stored rows, and the ApplySettings
                ' call below rebuilds mcolSystems from them.
                LoadSystemsData(oDBConn)

                SaveINISettings(oIni)
                ApplySettings(oIni)

            End If

            ' The stored copy now matches memory.
            mbDirty = False
            oIni.Dispose()
            oDBConn.Dispose()
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Forwards to EditSettingsEx with no parameter delegate and no block delegate.
    ''' </summary>
    Public Overrides Function EditSettings(ByVal sProfileName As String, ByVal sStrategyPath As String, ByVal delAddBlock As CStrategyBlockBase.DelegateAddStrategyMakerBlock) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            EditSettings = EditSettingsEx(sProfileName, sStrategyPath, Nothing, Nothing)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Edits copies: InitUI hands the dialog copies of both tables and an ini snapshot of the
    ''' current settings, and only when the dialog returns OK does GetValuesFromUI read the values
    ''' back and swap the copies in. Cancel leaves the block unchanged. mcolSystems is not rebuilt
    ''' here; that happens the next time ApplySettings or SetParameters runs.
    ''' </summary>
    Public Overrides Function EditSettingsEx(ByVal sProfileName As String, ByVal sPath As String, ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter, ByVal delAddBlock As CStrategyBlockBase.DelegateAddStrategyMakerBlock) As Boolean
        Dim sNativeInfo As String = String.Empty
        Dim oFrmEdit As frmBlockSystemTesting
        Dim bRet As Boolean

        Try
            oFrmEdit = New frmBlockSystemTesting

            mdelAddParam = delAddParam
            oFrmEdit.BlockReadOnly = BlockReadOnly

            Dim delAddFinderParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter = Nothing
            ' The dialog gets a delegate only when the caller supplied one; it points at the base
            ' class AddStrategyFinderParameters, and the caller's delegate is kept in
            ' mdelAddParam.
            If mdelAddParam IsNot Nothing Then delAddFinderParam = New CStrategyBlockBase.DelegateAddStrategyFinderParameter(AddressOf MyBase.AddStrategyFinderParameters)

            Dim dtSysCopy As System.Data.DataTable
            Dim dtParamCopy As System.Data.DataTable
            Dim dsDataCopy As System.Data.DataSet
            Dim oIniBefore As OSUtility.CIni

            InitUI(oFrmEdit.ctlBlockSystemTesting1, sPath, False, False, delAddFinderParam, dtSysCopy, dtParamCopy, dsDataCopy, oIniBefore)

            bRet = oFrmEdit.ShowDialog = System.Windows.Forms.DialogResult.OK

            If bRet Then GetValuesFromUI(oFrmEdit.ctlBlockSystemTesting1, dtSysCopy, dtParamCopy, dsDataCopy, oIniBefore)

            oFrmEdit.Dispose()

            EditSettingsEx = bRet
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Drops this block's _Systems and _Parameters tables and also a table named exactly after the
    ''' unique id; each table is checked first, so missing tables are skipped.
    ''' </summary>
    Public Overrides Sub DeleteSettings(ByVal sPath As String)
        Dim oDBConn As OSUtility.CADOConnection = Nothing
        Dim sNativeInfo As String = String.Empty
        Try
            oDBConn = New OSUtility.CADOConnection(DB_CONNECTION_STRING_PREFIX & sPath)

            oDBConn.Open()

            If oDBConn.TableExists(msUniqueID & "_Systems") Then
                oDBConn.ExecuteNonQuery("DROP TABLE [" & msUniqueID & "_Systems]")
            End If

            If oDBConn.TableExists(msUniqueID & "_Parameters") Then
                oDBConn.ExecuteNonQuery("DROP TABLE [" & msUniqueID & "_Parameters]")
            End If

            If oDBConn.TableExists(msUniqueID) Then
                oDBConn.ExecuteNonQuery("DROP TABLE [" & msUniqueID & "]")
            End If

            oDBConn.Close()


            oDBConn.Dispose()
            oDBConn = Nothing
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally
            If oDBConn IsNot Nothing Then oDBConn.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Replaces mcolTimeframes with one CPeriod per entry, sorted by the CPeriod comparer, the
    ''' period being both key and value. Both arrays must hold at least nNumPCs entries; a duplicate
    ''' period makes SortedList.Add throw, and the catch logs it with the list only partly filled.
    ''' Plot iterates this list.
    ''' </summary>
    Public Overrides Sub SetTimeFrames(ByVal nNumPCs As Short, ByRef anPeriodicity() As EldeLin.enuPeriodicity, ByRef anCompression() As Short)
        Dim tPC As OSUtility.CPeriod
        Dim sNativeInfo As String = String.Empty
        Try
            mcolTimeframes = New SortedList(New OSUtility.CPeriod, nNumPCs)
            For nIndex As Integer = 0 To nNumPCs - 1
                tPC = New OSUtility.CPeriod(CType(anPeriodicity.GetValue(nIndex), EldeLin.enuPeriodicity), CType(anCompression.GetValue(nIndex), Short))
                mcolTimeframes.Add(tPC, tPC)
            Next
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Describes this block's tunable settings as nested sorted lists: "SignalDirection" at the
    ''' top, then one entry per system row whose class is installed, keyed by the row Name and
    ''' holding Enabled, Force and Optimize plus one sub-list per parameter name with five typed
    ''' fields. Example: a system "A" with parameter "Len" yields colList("A")("Len")("MinValue")
    ''' typed as a double. SetParameters reads the same shape.
    ''' </summary>
    Public Overrides Sub GetParameterList(ByVal colList As SortedList)
        Dim nSystem As Integer
        Dim sClass As String
        Dim sSystemName As String
        Dim tDataRow As System.Data.DataRow
        Dim colParams As SortedList
        Dim colSystem As SortedList
        Dim sNativeInfo As String = String.Empty

        Try
            colList.Add("SignalDirection", EldeLin.enuFieldType.enuFieldTypeLong)
            ' System parametrid
            For nSystem = 0 To mdtSystems.Rows.Count - 1
                sClass = CType(mdtSystems.Rows(nSystem).Item("System"), String)
                sSystemName = CType(mdtSystems.Rows(nSystem).Item("Name"), String)
                If OST.gcolAllSystems.Contains(sClass) Then
                    colParams = New SortedList
                    colParams.Add("Enabled", EldeLin.enuFieldType.enuFieldTypeBoolean)
                    colParams.Add("Force", EldeLin.enuFieldType.enuFieldTypeBoolean)
                    colParams.Add("Optimize", EldeLin.enuFieldType.enuFieldTypeBoolean)
                    For Each tDataRow In mdtSystems.Rows(nSystem).GetChildRows("Systems")
                        colSystem = New SortedList
                        colSystem.Add("DefaultValue", EldeLin.enuFieldType.enuFieldTypeDouble)
                        colSystem.Add("MinValue", EldeLin.enuFieldType.enuFieldTypeDouble)
                        colSystem.Add("MaxValue", EldeLin.enuFieldType.enuFieldTypeDouble)
                        colSystem.Add("Increment", EldeLin.enuFieldType.enuFieldTypeDouble)
                        colSystem.Add("Optimize", EldeLin.enuFieldType.enuFieldTypeBoolean)
                        colParams.Add(CType(tDataRow("ParameterName"), String), colSystem)
                    Next

                    colList.Add(sSystemName, colParams)
                End If
            Next

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Writes values in the shape GetParameterList describes back into the table rows; every key is
    ''' optional, and systems whose class is not installed or whose name is absent are skipped.
    ''' Parameter rows are matched by ParameterName, not position, and numeric values are stored as
    ''' Single.
    ''' </summary>
    Public Overrides Sub SetParameters(ByVal colList As SortedList, ByVal bResetTraining As Boolean)
        Dim nSystem As Integer
        Dim nSystemParameter As Integer
        Dim sClass As String
        Dim sSystemName As String
        Dim tDataRow() As System.Data.DataRow
        Dim colParams As SortedList
        Dim colSystem As SortedList
        Dim sNativeInfo As String = String.Empty

        Try
            If colList.Contains("SignalDirection") Then
                mnAcceptableSignals = CType(colList.Item("SignalDirection"), CSignalsBase.enumAcceptableSignals)
            End If

            ' System parametrid
            For nSystem = 0 To mdtSystems.Rows.Count - 1
                sClass = CType(mdtSystems.Rows(nSystem).Item("System"), String)
                sSystemName = CType(mdtSystems.Rows(nSystem).Item("Name"), String)
                If OST.gcolAllSystems.Contains(sClass) And colList.Contains(sSystemName) Then
                    'System name
                    colParams = CType(colList.Item(sSystemName), SortedList)
                    'The Enabled, Force, and Optimize are entered in here as booleans
                    If colParams.Contains("Enabled") Then
                        mdtSystems.Rows(nSystem).Item("Enabled") = CType(colParams.Item("Enabled"), Boolean)
                    End If

                    If colParams.Contains("Force") Then
                        mdtSystems.Rows(nSystem).Item("Force") = CType(colParams.Item("Force"), Boolean)
                    End If

                    If colParams.Contains("Optimize") Then
                        mdtSystems.Rows(nSystem).Item("Optimize") = CType(colParams.Item("Optimize"), Boolean)
                    End If

                    'System parameters
                    tDataRow = mdtSystems.Rows(nSystem).GetChildRows("Systems")
                    For nSystemParameter = 0 To tDataRow.Length - 1
                        If colParams.Contains(CType(tDataRow(nSystemParameter).Item("ParameterName"), String)) Then
                            'Parameters
                            colSystem = CType(colParams.Item(CType(tDataRow(nSystemParameter).Item("ParameterName"), String)), SortedList)
                            'The System values come here only as doubles
                            If colSystem.Contains("DefaultValue") Then
                                tDataRow(nSystemParameter).Item("DefaultValue") = CType(colSystem.Item("DefaultValue"), Single)
                            End If

                            If colSystem.Contains("MinValue") Then
                                tDataRow(nSystemParameter).Item("MinValue") = CType(colSystem.Item("MinValue"), Single)
                            End If

                            If colSystem.Contains("MaxValue") Then
                                tDataRow(nSystemParameter).Item("MaxValue") = CType(colSystem.Item("MaxValue"), Single)
                            End If

                            If colSystem.Contains("Increment") Then
                                tDataRow(nSystemParameter).Item("Increment") = CType(colSystem.Item("Increment"), Single)
                            End If

                            If colSystem.Contains("Optimize") Then
                                tDataRow(nSystemParameter).Item("Optimize") = CType(colSystem.Item("Optimize"), Boolean)
                            End If

                        End If
                    Next
                End If

            Next
            ' Rebuilds mcolSystems so the new flags and values take effect on the next run.
            InitSystems()

            ' A fresh settings date lets NeedToOptimize notice the change.
            mdSettingsDate = Now

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

    ''' <summary>
    ''' Copies the systems and settings of another block into this one: the source is block
    ''' asBaseUniqueID(nIndex) of the base strategy when asStrategy is Nothing, otherwise block
    ''' asUniqueID(nIndex) of strategy asStrategy(nIndex). With bSaveSettings the result is then
    ''' written over this block's tables in the base strategy.
    ''' </summary>
    Public Overrides Sub SetBlocks(ByVal sBaseStrategy As String, ByVal asBaseUniqueID() As String, ByVal asStrategy() As String, ByVal asUniqueID() As String, ByVal nIndex As Integer, ByVal bSaveSettings As Boolean)
        Dim oDBConn As OSUtility.CADOConnection
        Dim sStrategy As String
        Dim sUniqueID As String
        Dim sSaveUniqueID As String
        Dim sNativeInfo As String = String.Empty
        Try
            If asStrategy Is Nothing Then
                sStrategy = sBaseStrategy
                sUniqueID = asBaseUniqueID(nIndex)
            Else
                sStrategy = asStrategy(nIndex)
                sUniqueID = asUniqueID(nIndex)
            End If
            ' Strategy files are resolved under the Strategies folder of the user application path
            ' with the .ots extension.
            Dim sStrategyPath As String = OSUtility.modAppUtils.UserAppPath & "\Strategies\" & sStrategy & ".ots"

            ' Create a local connection to the database we are using.
            oDBConn = New OSUtility.CADOConnection(DB_CONNECTION_STRING_PREFIX & sStrategyPath, "")

            ' Save the unique id of this block, to load it after
            sSaveUniqueID = msUniqueID
            ' msUniqueID names the tables and ini section, so it is swapped to the source block's
            ' id for the reads below and put back afterwards; the Finally block restores it even
            ' on failure, but only once sSaveUniqueID has been set.
            msUniqueID = sUniqueID

            ' Only LoadSystemsData runs here, without CreateAllTables, ValidateTables or
            ' UpdateSystems, so the source rows are taken as stored.
            LoadSystemsData(oDBConn)
            oDBConn.Close()
            oDBConn.Dispose()


            Dim oIni As New OSUtility.CIni(sStrategyPath, msUniqueID, "", Nothing)
            ApplySettings(oIni)
            oIni.Dispose()

            ' Restore the uniqueid of this block
            msUniqueID = sSaveUniqueID
            If bSaveSettings Then
                'Now save the changed settings to disk.
                sStrategyPath = OSUtility.modAppUtils.UserAppPath & "\Strategies\" & sBaseStrategy & ".ots"
                ' Dropping the tables first lets SaveSettings recreate them empty and write the
                ' copied rows in through its bReSave path.
                DeleteSettings(sStrategyPath)
                SaveSettings(sStrategyPath, True)
            End If

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally
            If sSaveUniqueID IsNot Nothing Then msUniqueID = sSaveUniqueID
        End Try
    End Sub

#End Region


#Region "   Outputs"

    ''' <summary>
    ''' Draws one system's signals on a system chart. sName is matched against "&lt;system
    ''' name&gt;-&lt;period&gt;" for every timeframe in mcolTimeframes; the matching system's
    ''' parameters are chosen as in GetParametersOfRightClickedItem, set on a plottable object
    ''' created from its ProgID, and signals are drawn either directly or recomputed on a data
    ''' provider of the requested timeframe.
    ''' </summary>
    Public Overrides Sub Plot(ByVal sUniqueID As String, _
                            ByVal sName As String, _
                            ByVal oDP As CNSDPBase, _
                            ByVal nPeriodicity As EldeLin.enuPeriodicity, _
                            ByVal nCompression As Short, _
                            ByVal nStartRec As Integer, _
                            ByVal nNumRec As Integer, _
                            ByVal oSymbol As INSSymbol, _
                            ByVal oResult As CVotingResultBase, _
                            ByVal oSignals As CVotingSignalsBase, _
                            ByVal oPlot As CSystemPlotExBase, _
                            ByVal oDisplaySettings As INSDisplaySettings, _
                            ByRef tSettings As TypeAnalyzeSettings)

        Dim sNativeInfo As String = String.Empty
        Dim tSystemInfo As TypeSystemInfo
        Dim tMatchSystemInfo As TypeSystemInfo
        Dim sPlotName As String
        Dim sLookupName As String
        Dim sPeriod As String
        Dim oSignalsEx As CSignalsExBase
        Dim oSignalsClassic As CSignalsExBase
        Dim oSystem As CSystemBase
        Dim afParams() As Single
        Dim nCnt As Integer

        Try
            tMatchSystemInfo = New TypeSystemInfo
            ' Check chart type
            If oPlot.PlotType <> EldeLin.enuPlotType.enuPlotTypeSystem Then Exit Sub

            ' Do not plot if symbol not match
            If msSymbol.Length > 0 And oDP.Symbol <> msSymbol Then Exit Sub

            sPeriod = OSUtility.CProfile.GetPeriod(nPeriodicity, nCompression).XShortDescription
            ' Example: for a system named "A" and a period whose short description is "P",
            ' sPlotName is "A-P"; it matches when sName is "A-P", or when sName is "A" through
            ' sLookupName. Exit For leaves only the inner loop, so a match under a later timeframe
            ' replaces an earlier one.
            For Each tPC As OSUtility.CPeriod In mcolTimeframes.Values
                sPeriod = tPC.XShortDescription

                For Each tSystemInfo In mcolSystems
                    sPlotName = tSystemInfo.sName & "-" & sPeriod
                    sLookupName = sName & "-" & sPeriod
                    If sPlotName = sName Then
                        tMatchSystemInfo = tSystemInfo
                        Exit For
                    ElseIf sPlotName = sLookupName Then
                        tMatchSystemInfo = tSystemInfo
                    End If
                Next
            Next

            'None match
            If tMatchSystemInfo.oSystem Is Nothing Then Exit Sub

            'Read status and create system
            oPlot.ProgID = OST.gcolAllSystems.Item(tMatchSystemInfo.oSystem.ShortName)
            oSystem = CVotingEngineLib.CreatePlottableObject(oPlot.ProgID)
            'Skip if we don't have the right license
            If oSystem.LibraryID <> 0 AndAlso Not modMain.goSecurity.AuthorizedSystem(oSystem.LibraryID) Then Exit Sub

            oPlot.Name = oSystem.ShortNameParam
            oPlot.SetChild(oSystem)
            oSystem.RightClickGraph = True

            ' Optimized parameters are loaded only for systems with parameters and the Optimize
            ' flag; if LoadResult finds nothing, or the flag is off, the defaults from the table
            ' are used.
            If tMatchSystemInfo.oSystem.NumParameters > 0 And tMatchSystemInfo.bOptimize Then
                Utility.goProfile.GetAnalyzeSettings(Nothing, EldeLin.enuPeriodicity.enuPeriodInvalid, 0, tSettings)
                If Not OSUtility.CStrategyBlockUtils.LoadResult(oResult, nPeriodicity, nCompression, tSettings.dBTEndDate, "Systems", tMatchSystemInfo.sName, tSettings, afParams) Then
                    afParams = tMatchSystemInfo.afDefParam
                End If
            Else
                afParams = tMatchSystemInfo.afDefParam
            End If
            ' afParams must hold at least the plotted system's NumParameters values; text
            ' parameters are skipped.
            For nCnt = 0 To oSystem.NumParameters - 1
                If oSystem.ParameterType(nCnt) <> enuParamType.enuParamTypeString Then
                    oSystem.ParameterValue(nCnt) = afParams(nCnt)
                End If
            Next

            oSignalsEx = New OSUtility.CSignals
            oSignalsEx.AcceptableSignals = mnAcceptableSignals

            ' Same periodicity and compression as the chart's data provider: the system plots
            ' itself. Otherwise signals are generated over the whole of a data provider built for
            ' the requested timeframe and re-added one by one into the first plot zone.
            If nPeriodicity = oDP.Periodicity And nCompression = oDP.Compression Then
                oSystem.CreatePlot(oDP, oSignalsEx, modMain.goIndiLib, oPlot)
                oPlot.PlotPriceSignals(oSignalsEx)

            Else
                'Create a new DP
                oDP = oDP.GetDP(enuDPConfirmation.enuDPConfirmationTimeFrame, nPeriodicity, nCompression)
                ' No data provider for that timeframe means nothing is drawn.
                If oDP Is Nothing Then Exit Sub
                'Create a new set of Signals for higher timeframes
                oSystem.CreateSignals(0, oDP.NumRec - 1, oDP, oSignalsEx, modMain.goIndiLib)
                If oSignalsEx.NumberOfSignals > 0 Then
                    oSignalsClassic = New OSUtility.CSignals
                    For nCnt = 0 To oSignalsEx.NumberOfSignals - 1
                        oSignalsClassic.AddSignalToPlot(CType(oSignalsEx.ArrSignals.GetValue(nCnt), EldeLin.enuSignals), _
                                                        CInt(oSignalsEx.ArrRecordNumbers.GetValue(nCnt)), _
                                                        0, EldeLin.enuPCDChartZone.enuChartZonePlot1)
                    Next
                    oPlot.PlotPriceSignals(oSignalsClassic)
                End If
            End If
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Left click with no modifier goes to DoAssistant; left click with nShift of 1 opens the vote
    ''' probe for record lRec. Other button and modifier combinations are ignored.
    ''' </summary>
    Public Overrides Sub ClickVote(ByVal nButton As Short, _
                                    ByVal nShift As Short, _
                                    ByVal sStrategyID As String, _
                                    ByVal sBlockID As String, _
                                    ByVal oDP As EldeLin.CNSDPBase, _
                                    ByVal oResult As CVotingResultBase, _
                                    ByVal oSignals As CVotingSignalsBase, _
                                    ByRef tSettings As TypeAnalyzeSettings, _
                                    ByVal oSymbol As INSSymbol, _
                                    ByVal nPeriodicity As EldeLin.enuPeriodicity, _
                                    ByVal nCompression As Short, _
                                    ByVal lRec As Integer, _
                                    ByVal sStrategyPath As String)

        ' Purpose   : Proces click for Vote label
        Dim sNativeInfo As String = String.Empty

        Try
            ' Check which mouse button was clicked 
            If nButton = 1 And nShift = 0 Then
                DoAssistant()
                Exit Sub
            End If

            If nButton = 1 And nShift = 1 Then
                DoVoteProbe(oSignals, tSettings.dBTEndDate, oDP, lRec)
                Exit Sub
            End If
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the parameter set a clicked track was drawn with. sName has the form
    ''' "&lt;system&gt;-&lt;period&gt;"; the text before the last hyphen is compared with each
    ''' system's ShortName. Example: "RSI-Day" becomes "RSI". bValidParams is True only when a
    ''' system matched; otherwise the result is Nothing.
    ''' </summary>
    Public Overrides Function GetParametersOfRightClickedItem(ByVal sUniqueId As String, _
                                                                ByVal sName As String, _
                                                                ByVal nPeriodicity As enuPeriodicity, _
                                                                ByVal nCompression As Short, _
                                                                ByVal oResult As CVotingResultBase, _
                                                                ByVal oSignals As CVotingSignalsBase, _
                                                                ByVal bSystem As Boolean, _
                                                                ByRef tSettings As TypeAnalyzeSettings, _
                                                                ByRef bValidParams As Boolean) As Single()
        Dim sNativeInfo As String = String.Empty
        Dim tSysInfo As TypeSystemInfo
        Dim afParams() As Single
        Dim sSystemName As String

        Try
            ' Define variables
            afParams = Nothing
            ' A name with no hyphen makes the length -1, which Mid rejects; the catch then logs it
            ' and the result is Nothing.
            sSystemName = Mid(sName, 1, sName.LastIndexOf("-"))

            ' Loob systema, leida oige system...            
            For Each tSysInfo In mcolSystems
                ' ShortName is compared, not the row Name; AddSystem writes ShortName into both,
                ' so they agree for rows created by this block.
                If tSysInfo.oSystem.ShortName = sSystemName Then
                    ' Do we optimize?
                    If tSysInfo.oSystem.NumParameters > 0 And tSysInfo.bOptimize = True Then
                        ' Yes, so load parameters
                        If Not OSUtility.CStrategyBlockUtils.LoadResult(oResult, nPeriodicity, nCompression, tSettings.dBTEndDate, "Systems", tSysInfo.sName, tSettings, afParams) Then
                            afParams = tSysInfo.afDefParam
                        End If
                    Else
                        ' Set Default
                        afParams = tSysInfo.afDefParam
                    End If

                    ' Parameetrid olemas...
                    bValidParams = True
                    Exit For
                End If
            Next tSysInfo

            ' No matching parameters found
            If afParams Is Nothing Then bValidParams = False

            ' Get Parmaeters of selected object
            GetParametersOfRightClickedItem = afParams

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Shows FrmSystemAssistant for the clicked track: a header of the short system name and period
    ''' description, the system description, a table of parameter names and the values in use, and
    ''' the backtest statistics of the track whose name equals sName. The system is found by
    ''' ShortName, as in GetParametersOfRightClickedItem.
    ''' </summary>
    Public Overrides Sub ClickTrack(ByVal nButton As Short, _
                                    ByVal nShift As Short, _
                                    ByVal sUniqueID As String, _
                                    ByVal oDP As EldeLin.CNSDPBase, _
                                    ByVal oResult As CVotingResultBase, _
                                    ByVal oSignals As CVotingSignalsBase, _
                                    ByVal nPeriodicity As EldeLin.enuPeriodicity, _
                                    ByVal nCompression As Short, _
                                    ByRef tSettings As TypeAnalyzeSettings, _
                                    ByVal sName As String, _
                                    ByVal nType As EldeLin.enuTrackType)

        Dim sNativeInfo As String = String.Empty
        Dim nSys As Integer
        Dim nTrack As Integer
        Dim nParam As Integer
        Dim sSignal As String
        Dim sBody As String
        Dim sHeader As String

        Dim tSysInfo As TypeSystemInfo
        Dim sSymbol As String
        Dim sDisplayName As String
        Dim sSystemName As String
        Dim sPErfStatictics As String
        Dim sParamName As String
        Dim tStat As TypeSysStats

        Dim sSystemParameters As String
        Dim sShortSysName As String
        Dim nMaxLen As Integer
        Dim afParams() As Single
        Dim enSystemClass As enuSystemClass

        Try
            sDisplayName = Nothing
            sSymbol = Nothing
            sSystemName = Nothing
            sSystemParameters = Nothing
            sPErfStatictics = Nothing

            sDisplayName = ""

            ' Décoder le tag de la track
            ' système
            sShortSysName = Mid(sName, 1, sName.LastIndexOf("-"))

            sSymbol = "Assistant for " & sName
            sHeader = sShortSysName & " " & OSUtility.CProfile.GetPeriodDescription(nPeriodicity, nCompression)

            For Each tSysInfo In mcolSystems
                If tSysInfo.oSystem.ShortName = sShortSysName Then
                    sSystemName = tSysInfo.oSystem.Description
                    sDisplayName = tSysInfo.oSystem.Name
                    enSystemClass = tSysInfo.oSystem.Class
                    ' Pour chaque track du système
                    For nSys = 0 To oSignals.NumTracks(nPeriodicity, nCompression) - 1
                        ' Tracks are scanned by index until the one whose name equals sName is
                        ' found; TrackSignals returns each track's name through sSignal.
                        oSignals.TrackSignals(nPeriodicity, nCompression, CType(nSys, Short), sSignal, False, False, 0, 0, Nothing, Nothing, Nothing, 0)
                        If sName = sSignal Then
                            ' Est-ce cette track-là
                            ' Obtenir les données de performance
                            oSignals.TrackStatistics(nPeriodicity, nCompression, CType(nSys, Short), tSettings.dBTEndDate, tStat)


                            ' Each statistic is padded with spaces to a seven-character column so
                            ' it lines up under the heading added later. Example: an nl of 12 is
                            ' followed by five spaces.
                            sPErfStatictics = tStat.nl & _
                                            New String(" "c, 7 - Len(CStr(tStat.nl))) & _
                                            tStat.pl & _
                                            New String(" "c, 7 - Len(CStr(tStat.pl))) & _
                                            tStat.ns & _
                                            New String(" "c, 7 - Len(CStr(tStat.ns))) & _
                                            tStat.ps & _
                                            New String(" "c, 7 - Len(CStr(tStat.ps))) & _
                                            CStr(tStat.nHitRate) & _
                                            New String(" "c, 7 - Len(CStr(tStat.nHitRate))) & _
                                            Math.Round(tStat.fNet, 2) & _
                                            New String(" "c, 7 - Len(CStr(Math.Round(tStat.fNet, 2)))) & _
                                            tStat.nDaysInMarket & _
                                            New String(" "c, 7 - Len(CStr(tStat.nDaysInMarket))) & _
                                            tStat.fAPR
                            Exit For
                        End If
                    Next nSys


                    'Parameetrid
                    For nParam = 0 To tSysInfo.oSystem.NumParameters - 1
                        ' nMaxLen is the longest parameter name, found before the lines are built
                        ' so every value starts in the same column.
                        If Len(tSysInfo.oSystem.ParameterName(nParam)) > nMaxLen Then nMaxLen = Len(tSysInfo.oSystem.ParameterName(nParam))
                    Next
                    If tSysInfo.oSystem.NumParameters > 0 And tSysInfo.bOptimize Then
                        If Not OSUtility.CStrategyBlockUtils.LoadResult(oResult, nPeriodicity, nCompression, tSettings.dBTEndDate, "Systems", tSysInfo.sName, tSettings, afParams) Then
                            afParams = tSysInfo.afDefParam
                        End If
                    Else
                        afParams = tSysInfo.afDefParam
                    End If

                    ' Example: with names "Len" and "Smooth", nMaxLen is 6, so "Len" is followed
                    ' by 13 spaces and "Smooth" by 10.
                    For nParam = 0 To tSysInfo.oSystem.NumParameters - 1
                        sSystemParameters = sSystemParameters & tSysInfo.oSystem.ParameterName(nParam) & _
                                    New String(" "c, nMaxLen - Len(tSysInfo.oSystem.ParameterName(nParam)) + 10) & _
                                    afParams.GetValue(nParam) & vbCrLf
                        If Len(tSysInfo.oSystem.ParameterName(nParam)) > nMaxLen Then nMaxLen = Len(tSysInfo.oSystem.ParameterName(nParam))
                    Next
                    Exit For ' On a trouvé, on sort
                End If
            Next


            ' When no system matched, sSystemName is Nothing and becomes just a line break.
            sSystemName = sSystemName & vbCrLf

            ' Section headings are added only when there is content; the statistics heading names
            ' the eight columns in the order they were padded.
            If sSystemParameters <> "" Then
                sSystemParameters = "Parameters:" & vbCrLf & sSystemParameters
            End If
            If sPErfStatictics <> "" Then
                sPErfStatictics = "Backtest Results:" & vbCrLf & _
                                    "NL     PL     NS     PS     HR%    P%     DAYS   APR%" & vbCrLf & _
                                    sPErfStatictics
            End If

            ' Shown modally and disposed once closed.
            Dim frmAssistant As New FrmSystemAssistant(sSymbol, Nothing, sDisplayName, sHeader, sSystemName, sSystemParameters, sPErfStatictics, True, enSystemClass)
            frmAssistant.ShowDialog()
            frmAssistant.Dispose()
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

#End Region


#Region "   Executables"

    ''' <summary>
    ''' Runs the optimization pass for this period and then generates the tracks. When
    ''' COptimizator.RunGlobalOptimization returns False, no tracks are produced in this call;
    ''' mcolSystems and both global result lists are handed to it.
    ''' </summary>
    Public Overrides Sub Analyze(ByVal oDP As CNSDPBase, ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal bOptimize As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As INSSymbol, ByVal oResult As CVotingResultBase, ByRef oSignals As CVotingSignalsBase, ByRef anScoreLong() As Short, ByRef anScoreShort() As Short)
        Dim tPC As OSUtility.CPeriod
        Dim sNativeInfo As String = String.Empty

        ' Purpose   : Analyze Method
        '             Brings that class back to a state where it can 
        '             process the analyze calls.
        Try

            ' tPC names the period whose tracks RunSystems clears and fills; track names use the
            ' data provider's own period description.
            tPC = New OSUtility.CPeriod(nPeriodicity, nCompression)
            If Not COptimizator.RunGlobalOptimization(nPeriodicity, nCompression, tSettings, False, mcolSystems, mlistResults, mlistGlobalResults) Then Exit Sub

            ' Execute all systems
            RunSystems(oDP, oSymbol, lStartRec, lNumRec, bOptimize, tSettings, oResult, oSignals, tPC)

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when nothing in this block can be optimized. It returns False when an enabled,
    ''' optimize-flagged, compiled system has a flagged parameter that is neither a text nor a
    ''' choice (enumeration) parameter. It also returns False when the NPP stop is enabled without
    ''' reversing signals, when higher timeframes are interpolated for a positive timeframe, or when
    ''' mdtSystems is not loaded.
    ''' </summary>
    Public Overrides Function NoOptimization() As Boolean
        Dim sNativeInfo As String = String.Empty

        Try
            ' With no tables loaded the block is reported as optimizable.
            If mdtSystems Is Nothing Then
                NoOptimization = False
                Exit Function
            End If

            Dim tDataRow As System.Data.DataRow

            For Each tDataRow In mdtSystems.Rows
                If tDataRow.RowState <> DataRowState.Deleted Then
                    ' Only enabled, optimize-flagged rows are examined; deleted rows are skipped.
                    If tDataRow("Enabled") AndAlso tDataRow("Optimize") Then

                        Dim sClass As String
                        Dim oSystem As EldeLin.CSystemBase

                        sClass = tDataRow("System")
                        ' The catalog object supplies the parameter count and types for this row's
                        ' class.
                        oSystem = CType(OSVotingEngine.modSDK.gcolAllSystemObjects.Item(sClass), EldeLin.CSystemBase)

                        If oSystem.Compiled Then
                            For nParam As Integer = 0 To oSystem.NumParameters - 1
                                If oSystem.ParameterType(nParam) <> EldeLin.enuParamType.enuParamTypeString And oSystem.ParameterType(nParam) <> enuParamType.enuParamTypeEnum Then
                                    ' Parameter rows are read by position, relying on the Name,
                                    ' Parameter ordering LoadSystemsData applies.
                                    If tDataRow.GetChildRows("Systems")(nParam).Item("Optimize") Then
                                        NoOptimization = False
                                        Exit Function
                                    End If
                                End If
                            Next nParam
                        End If
                    End If
                End If
            Next tDataRow

            ' Example: with the NPP stop off, enuUsePreviousBar and an mnTimeframe of +1 give
            ' False, while -1 or 0 give True; any other method gives True.
            If Not mbReversingSignals AndAlso moStopNPP.Enabled Then
                NoOptimization = False
            ElseIf mnHigherTimeframesMethod = enuHigherTimeframesMethod.enuUsePreviousBar Then
                NoOptimization = (mnTimeframe <= 0)
            Else
                NoOptimization = True
            End If
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Turns systems on or off by the suffix of their description, compared in upper case: "-ST"
    ''' follows bShortTerm, "-MT" bMediumTerm and "-LT" bLongTerm, and other systems keep their
    ''' flag. Example: "Trend-lt" becomes "TREND-LT" and follows bLongTerm. Only mcolSystems
    ''' changes; the table rows keep their stored Enabled values, so the next InitSystems run
    ''' restores them.
    ''' </summary>
    Public Sub EnableSystemsByTerm(ByVal bShortTerm As Boolean, ByVal bMediumTerm As Boolean, ByVal bLongTerm As Boolean)
        Dim sNativeInfo As String = String.Empty
        Dim nGroup As Integer
        Dim nGroupCount As Integer
        Dim tSystemInfo As TypeSystemInfo

        Try

            ' TypeSystemInfo is a Structure, so changing tSystemInfo changes only a copy; the
            ' edited copies are gathered here and the Collection is cleared and rebuilt with the
            ' same keys and order.
            Dim alstSystems As New List(Of TypeSystemInfo)(mcolSystems.Count)

            'Enable or disable each system by its term
            With mcolSystems
                nGroupCount = .Count
                ' Visual Basic Collection items are numbered from 1.
                For nGroup = 1 To nGroupCount
                    tSystemInfo = CType(.Item(nGroup), TypeSystemInfo)
                    If tSystemInfo.sDescription.ToUpper.EndsWith("-ST") Then
                        If tSystemInfo.bEnabled <> bShortTerm Then
                            'false = disable
                            tSystemInfo.bEnabled = bShortTerm
                        End If

                    ElseIf tSystemInfo.sDescription.ToUpper.EndsWith("-MT") Then
                        If tSystemInfo.bEnabled <> bMediumTerm Then
                            'false = disable
                            tSystemInfo.bEnabled = bMediumTerm
                        End If

                    ElseIf tSystemInfo.sDescription.ToUpper.EndsWith("-LT") Then
                        If tSystemInfo.bEnabled <> bLongTerm Then
                            'false = disable
                            tSystemInfo.bEnabled = bLongTerm
                        End If
                    End If
                    alstSystems.Add(tSystemInfo)
                Next
            End With

            mcolSystems.Clear()
            For Each oSystemInfo As TypeSystemInfo In alstSystems
                mcolSystems.Add(oSystemInfo, oSystemInfo.sName)
            Next


        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

#End Region


#Region "   VBA Scripts"

    ''' <summary>
    ''' Uses the block name.
    ''' </summary>
    Public Overrides ReadOnly Property VBAScriptNotifyName() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return Me.Name
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property VBAScriptNotifyPriority() As EldeLin.enumNotifyPriority
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return EldeLin.enumNotifyPriority.enuLowest
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Only deleted system scripts matter; msStrategyPath is Nothing until LoadSettings has run.
    ''' The reload goes through the full LoadSettings, so UpdateSystems drops rows whose class is no
    ''' longer installed.
    ''' </summary>
    Public Overrides Sub VBAScriptDeleted(ByVal nType As EldeLin.enumVBAScriptType, ByVal sProgID As String)
        Dim sNativeInfo As String = String.Empty
        Try
            If nType <> enumVBAScriptType.enuSystem Then Exit Sub
            If msStrategyPath Is Nothing Then Exit Sub

            Me.LoadSettings(msStrategyPath, "", "", Me.msStrategyPassWord)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Reloads once if any changed script is a system script; other script types are ignored.
    ''' </summary>
    Public Overrides Sub VBAScriptChanged(ByRef anType() As EldeLin.enumVBAScriptType, ByRef asProgID() As String)
        Dim sNativeInfo As String = String.Empty
        Dim bFound As Boolean
        Try
            If msStrategyPath Is Nothing Then Exit Sub
            Dim i As Integer


            For i = 0 To anType.Length - 1
                If CInt(anType.GetValue(i)) = enumVBAScriptType.enuSystem Then
                    bFound = True
                    Exit For
                End If
            Next

            If bFound Then
                Me.LoadSettings(msStrategyPath, "", "", Me.msStrategyPassWord)
            End If
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Nothing to do after the batch of change notifications.
    ''' </summary>
    Public Overrides Sub VBAScriptChangedFinalCall()
        Dim sProc As String = String.Empty
    End Sub

#End Region

#Region "   Training"

    ''' <summary>
    ''' Full training is offered only when NoOptimization is False and the profile enables
    ''' GlobalOptimization under "Time Periods"; otherwise none.
    ''' </summary>
    Public Overrides ReadOnly Property GloballyOptimizable() As EldeLin.enuAITrain
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                If NoOptimization() Then Return enuAITrain.enuAITrainNone
                If Not Utility.goProfileIni.LoadData("Time Periods", "GlobalOptimization", False) Then
                    Return enuAITrain.enuAITrainNone
                Else
                    Return enuAITrain.enuAITrainFull
                End If
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

#End Region

#Region "   Global Optimization Results"
    ''' <summary>
    ''' Results keyed by period, then date, then system name, filled through
    ''' COptimizator.GlobalOptimizationCollectData in RunSystems and passed to RunGlobalOptimization
    ''' in Analyze.
    ''' </summary>
    Private mlistResults As SortedList(Of OSUtility.CPeriod, SortedList(Of DateTime, SortedList(Of String, SortedList)))
    ''' <summary>
    ''' Parameter sets keyed by period, then backtest end date, then system name; when global
    ''' optimization is on and a system is not optimized in this pass, RunSystems takes its
    ''' parameters from here.
    ''' </summary>
    Private mlistGlobalResults As SortedList(Of OSUtility.CPeriod, SortedList(Of DateTime, SortedList(Of String, Single())))
#End Region

#Region "   Help functions"

    Friend ReadOnly Property HigherTimeframesMethod() As enuHigherTimeframesMethod
        Get
            Return mnHigherTimeframesMethod
        End Get
    End Property

    ''' <summary>
    ''' Order matters: InitSystems rebuilds mcolSystems from the current tables before the ini
    ''' values are read. The keys and defaults here must match SaveINISettings, and the SettingsDate
    ''' default of #1/1/1970# is the value LoadSettings treats as never stamped.
    ''' </summary>
    Private Sub ApplySettings(ByVal oIni As OSUtility.CIni)
        InitSystems()

        ' Loads the stops, reversing flag and optimization metric through the metrics control.
        ctlOptimizationMetrics.LoadSettings(oIni, Me.moStops, Me.moStopNBar, Me.moStopNPP, True, Me.mbReversingSignals, True, mnOptimizeBy, enuCalculationType.enuCalculationTypeHitRate)
        msSymbol = oIni.LoadData("General", "Symbol", "")
        mnTimeframe = oIni.LoadData("General", "TimeFrame", 0)
        mnHigherTimeframesMethod = CType(oIni.LoadData("General", "HigherTimeframesMethod", 1), enuHigherTimeframesMethod)
        mnAcceptableSignals = CType(oIni.LoadData("General", "AcceptableSignals", 2), CSignalsBase.enumAcceptableSignals)
        mdSettingsDate = oIni.LoadData("General", "SettingsDate", #1/1/1970#)
    End Sub

    ''' <summary>
    ''' Prepares the edit control on copies: an ini snapshot of the current settings for later
    ''' comparison, copies of both tables linked by their own "Systems" relation, and the current
    ''' settings. The caller keeps the copies for GetValuesFromUI.
    ''' </summary>
    Friend Sub InitUI(ByVal oCtl As ctlBlockSystemTesting, ByVal sPath As String, ByVal bEnableAlignTimeframes As Boolean, ByVal bHigherTimeframesPresent As Boolean, ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter, ByRef dtSysCopy As System.Data.DataTable, ByRef dtParamCopy As System.Data.DataTable, ByRef dsDataCopy As System.Data.DataSet, ByRef oIniBefore As OSUtility.CIni)
        Dim oDBConn As New OSUtility.CADOConnection

        oIniBefore = New OSUtility.CIni
        SaveINISettings(oIniBefore)
        ' DataTable.Copy keeps both the schema and the row states.
        dtSysCopy = mdtSystems.Copy()
        dtParamCopy = mdtParameters.Copy()
        dsDataCopy = OSUtility.CADOConnection.ConnectTables("Systems", dtSysCopy, "Name", dtParamCopy, "Name")

        oCtl.Initialize(sPath, msUniqueID, mbUsedForConfirmation, _
                        dtSysCopy, dtParamCopy, _
                        msSymbol, mnTimeframe, _
                        bEnableAlignTimeframes, bHigherTimeframesPresent, mnHigherTimeframesMethod, _
                        moStopNBar, moStopNPP, mbReversingSignals, _
                         mnOptimizeBy, mnAcceptableSignals, delAddParam)

        oDBConn.Dispose()
    End Sub

    ''' <summary>
    ''' Reads the edited settings into the fields, decides whether anything changed, and adopts the
    ''' edited tables. The dirty checks stop at the first change: ini comparison first, then pending
    ''' changes in either table or the data set. Example: unticking Enabled on one row leaves a
    ''' modified row, so dtSysCopy.GetChanges is not Nothing.
    ''' </summary>
    Friend Sub GetValuesFromUI(ByVal oCtl As ctlBlockSystemTesting, ByVal dtSysCopy As System.Data.DataTable, ByVal dtParamCopy As System.Data.DataTable, ByVal dsDataCopy As System.Data.DataSet, ByVal oIniBefore As OSUtility.CIni)
        Dim oIniAfter As New OSUtility.CIni


        oCtl.GetValues(msSymbol, mnTimeframe, _
                    mnHigherTimeframesMethod, moStopNBar, _
                    moStopNPP, mbReversingSignals, mnOptimizeBy, mnAcceptableSignals)

        If Not mbDirty Then
            SaveINISettings(oIniAfter)
            ' A nonzero CompareTo result between the two snapshots counts as a change.
            mbDirty = (oIniBefore.CompareTo(oIniAfter) <> 0)
        End If
        ' Row states survived the copy, so edits still pending before the dialog opened also
        ' count.
        If Not mbDirty Then mbDirty = (dtSysCopy.GetChanges() IsNot Nothing)
        If Not mbDirty Then mbDirty = (dtParamCopy.GetChanges() IsNot Nothing)
        If Not mbDirty Then mbDirty = (dsDataCopy.GetChanges() IsNot Nothing)

        ' The copies replace the originals even when nothing changed.
        mdtSystems = dtSysCopy
        mdtParameters = dtParamCopy
        mdsData = dsDataCopy
    End Sub

    ''' <summary>
    ''' Produces one track per enabled, authorized system for oPeriod. For each system it decides
    ''' whether to optimize now, reuse a stored or global parameter set, or fall back to defaults;
    ''' it then generates signals over a warm-up window, applies stops, adds the track and stores
    ''' its statistics with the parameter set. Tracks for the period are cleared first, and
    ''' TickCount is increased when the pass finishes or has no bars.
    ''' </summary>
    Private Sub RunSystems( _
                            ByVal oDP As EldeLin.CNSDPBase, _
                            ByVal oSymbol As INSSymbol, _
                            ByVal nStartRec As Integer, _
                            ByVal nNumRec As Integer, _
                            ByVal bOptimize As Boolean, _
                            ByRef tSettings As TypeAnalyzeSettings, _
                            ByVal oResult As CVotingResultBase, _
                            ByVal oSignals As CVotingSignalsBase, _
                            ByVal oPeriod As OSUtility.CPeriod)
        ' Purpose   : Run systems
        Dim nSystem As Integer
        ' Index of the next track; it advances only when a track is actually added, keeping it in
        ' step with the tracks cleared at the start.
        Dim nTrack As Short
        Dim lWarmUp As Integer
        Dim lBars As Integer
        Dim lOptStartRec As Integer
        Dim lOptNumRec As Integer
        Dim lOptWarmUp As Integer
        Dim lOptBars As Integer
        Dim nPattern As Integer
        Dim anSignals() As Integer
        Dim tInfo() As TypePatternSystemInfo
        Dim tStats As TypeSysStats
        Dim oSignalsEx As CSignalsExBase = New OSUtility.CSignals
        Dim bNeedToOptimize As Boolean
        Dim bGlobalOptimize As Boolean
        Dim tSystemInfo As TypeSystemInfo
        Dim oSystem As CSystemBase
        Dim afParams() As Single
        Dim afInParams() As Single
        Dim sName As String
        Dim nSignal As Integer
        Dim sPeriod As String
        Dim sSystemName As String = Nothing
        Dim colResult As SortedList
        Dim bSaveDateChanged As Boolean
        Dim nGlobalPctS As Integer
        Dim nGlobalPctPrevMax As Integer
        Dim bGlobalOptimization As Boolean
        Dim bUpdateResults As Boolean

        'Skip if no data
        If oDP Is Nothing Then Exit Sub

        'For Vote Probe, Need to call below on every plot
        oSignals.ClearTracks(oPeriod.Periodicity, oPeriod.Compression)

        ' Skip if no data
        If nNumRec = 0 Or oDP.NumRec = 0 Then
            ' Even with no bars, the tick count for the period is increased before leaving.
            oSignals.TickCount(oPeriod.Periodicity, oPeriod.Compression) += 1
            Exit Sub
        End If

        ' Decided from tSettings, the block's settings date and the force flag; it can force
        ' optimization below and feeds tSettings.bOptimized at the end.
        bNeedToOptimize = OSUtility.CStrategyBlockUtils.NeedToOptimize(tSettings, mdSettingsDate, tSettings.bForceFullOptimization)

        'Is DP with MDH data...
        If Not oDP.ProfitData.IsValid Then
            ' Without valid profit data nothing is generated and the tick count is left unchanged.
            Exit Sub
        Else
            ' The profile's GlobalOptimization flag decides below which passes optimize and where
            ' non-optimized parameter sets come from.
            bGlobalOptimization = Utility.goProfileIni.LoadData("Time Periods", "GlobalOptimization", False)
        End If

        ' Get optimization intervals
        OSUtility.CStrategyBlockUtils.GetOptimizationIntervals(oDP, tSettings, lOptStartRec, lOptNumRec, lOptWarmUp, lOptBars)
        ' Record of the statistics date, passed on to CalcTrackStatistics.
        nPattern = oDP.FindRecordByDate(tSettings.dStatsDate)

        'Populate the train data
        sPeriod = oDP.Period.XShortDescription
        ' Stored results are loaded only when at least one enabled, optimize-flagged system has
        ' parameters; colResult is read only under the same condition.
        For Each tSystemInfo In mcolSystems
            If tSystemInfo.bEnabled AndAlso tSystemInfo.bOptimize AndAlso tSystemInfo.oSystem.NumParameters > 0 Then
                ' Load optimized parameters
                bGlobalOptimize = True
                Exit For
            End If
        Next

        If bGlobalOptimize Then
            ' Here sSystemName holds the period description and is used only in progress messages.
            sSystemName = oDP.Period.DescriptionTL
            'first load results from SystemStrategyResults "" folder, if any...
            OSUtility.CStrategyBlockUtils.LoadResults(oResult, oDP.Periodicity, oDP.Compression, tSettings.dBTEndDate, "Systems", tSettings, colResult)
        End If

        ' Collects the final parameter set of every optimize-flagged system for SaveResults.
        Dim colAllParameters As New SortedList(mcolSystems.Count)

        Dim bIncremental As Boolean
        ' A value of "1" under Optimization, Incremental in Optimize.ini selects the incremental
        ' optimizer; any other value selects the exhaustive one.
        bIncremental = (OSUtility.CIni.LoadStringFromIni(OSUtility.modAppUtils.UserAppPath & "\Optimize.ini", "Optimization", "Incremental", "0") = "1")

        For nSystem = 1 To mcolSystems.Count
            tSystemInfo = mcolSystems.Item(nSystem)

            ' Disabled or unauthorized systems add no track and do not move nTrack.
            If tSystemInfo.bEnabled AndAlso tSystemInfo.bAuthorized Then
                ' The track name is "<row Name>-<period short description>", the form Plot matches
                ' and the click handlers split at the last hyphen.
                oSystem = tSystemInfo.oSystem

                'sName is in update systems items
                sName = tSystemInfo.sName & "-" & sPeriod

                ' One signal collection is reused for every system, so it is reset first.
                oSignalsEx.Reset()
                If bGlobalOptimize AndAlso tSystemInfo.bOptimize AndAlso oSystem.NumParameters > 0 Then

                    ' A stored set is used only when its length equals the system's current
                    ' parameter count; otherwise afParams is Nothing, which forces optimization in
                    ' the non-global case.
                    If colResult.Contains(tSystemInfo.sName) Then
                        Dim afResult() As Single = CType(colResult.Item(tSystemInfo.sName), Single())
                        If afResult.Length = oSystem.NumParameters Then
                            afParams = afResult
                        Else
                            afParams = Nothing
                        End If
                    Else
                        afParams = Nothing
                    End If

                    ' With global optimization on, systems are optimized only on the per-symbol
                    ' training pass. Otherwise they are optimized on the analyze or per-symbol
                    ' training pass when bOptimize or bNeedToOptimize is set or no usable stored
                    ' set exists. Example: global off, analyze pass, stored set of matching
                    ' length, neither flag set: no optimization, and the stored set is used.
                    If IIf(bGlobalOptimization, _
                            (tSettings.nPass = enuNeuralNetworkPass.enuTrainPerSymbol), _
                            ((tSettings.nPass = enuNeuralNetworkPass.enuAnalyze OrElse tSettings.nPass = enuNeuralNetworkPass.enuTrainPerSymbol) AndAlso (bOptimize Or bNeedToOptimize Or afParams Is Nothing))) Then
                        ' An empty optimization interval falls back to a copy of the defaults.
                        If lOptNumRec > 0 Then
                            ' A True result marks the pass as optimized, which drives the progress
                            ' messages and tSettings.bOptimized.
                            If OptimizeSystem(tSystemInfo, oDP, oSymbol, lOptStartRec, lOptNumRec, bIncremental) Then bSaveDateChanged = True
                            If Not afParams Is Nothing Then
                                ' The stored entry for this system is dropped from colResult now
                                ' that a new set replaces it.
                                colResult.Remove(tSystemInfo.sName)
                            End If
                            ' The array added is afOptParam itself, shared with the entry in
                            ' mcolSystems; results are saved only on an analyze pass.
                            colAllParameters.Add(tSystemInfo.sName, tSystemInfo.afOptParam)
                            bUpdateResults = (tSettings.nPass = enuNeuralNetworkPass.enuAnalyze)
                            ' afParams gets its own copy so later writes into afOptParam do not
                            ' change the values used for this track.
                            ReDim afParams(tSystemInfo.afOptParam.Length - 1)
                            Array.Copy(tSystemInfo.afOptParam, afParams, tSystemInfo.afOptParam.Length)
                        Else
                            ReDim afParams(tSystemInfo.afDefParam.Length - 1)
                            Array.Copy(tSystemInfo.afDefParam, afParams, tSystemInfo.afDefParam.Length)
                        End If
                    Else
                        ' Global mode outside the optimizing pass: the set comes from
                        ' mlistGlobalResults for this period, backtest end date and system name,
                        ' or the defaults when any level is missing. Finding one marks the results
                        ' for saving.
                        If bGlobalOptimization Then
                            'get aparams in listGlobalResults
                            If mlistGlobalResults IsNot Nothing AndAlso mlistGlobalResults.ContainsKey(oPeriod) Then
                                Dim oListByDate As SortedList(Of Date, SortedList(Of String, Single())) = mlistGlobalResults(oPeriod)
                                If oListByDate IsNot Nothing Then
                                    If oListByDate.ContainsKey(tSettings.dBTEndDate) Then
                                        Dim oResultList As SortedList(Of String, Single()) = oListByDate(tSettings.dBTEndDate)
                                        If oResultList IsNot Nothing Then
                                            If oResultList.ContainsKey(tSystemInfo.sName) Then
                                                afParams = oResultList(tSystemInfo.sName)
                                                bUpdateResults = True
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                            If afParams Is Nothing Then
                                afParams = tSystemInfo.afDefParam
                            End If
                        End If

                        If afParams Is Nothing Then afParams = tSystemInfo.afDefParam

                        ' In the non-global path, afParams is the stored set read from colResult,
                        ' or the defaults when there is none.
                        colAllParameters.Add(tSystemInfo.sName, afParams)
                    End If

                    ' Every optimize-flagged system with parameters reports the set it runs with,
                    ' for this period and backtest end date, into mlistResults.
                    COptimizator.GlobalOptimizationCollectData(tSettings, oPeriod, tSettings.dBTEndDate, tSystemInfo.sName, oDP.Symbol, afParams, mlistResults)
                Else
                    'Use Default parameters
                    afParams = tSystemInfo.afDefParam
                End If

                'Figure out where to start generating signals from
                lWarmUp = nStartRec - oSystem.WarmupPeriod(tSystemInfo.afMaxParam)
                ' The window starts early enough for the system's warm-up at its largest parameter
                ' values and is clipped to the data. Example: nStartRec 100, warm-up 30 and
                ' nNumRec 50 give lWarmUp 70 and lBars 80, records 70 to 149; with only 120
                ' records lBars becomes 50.
                If lWarmUp < 0 Then lWarmUp = 0
                lBars = nNumRec + (nStartRec - lWarmUp)
                If lWarmUp + lBars > oDP.NumRec Then lBars = oDP.NumRec - lWarmUp

                ' The system object is shared with SystemOptimizator, which leaves its last
                ' candidate values in it. Parameters are therefore set again just before signals
                ' are generated. Text parameters are skipped, and afParams must hold at least
                ' NumParameters values.
                For nParam As Integer = 0 To oSystem.NumParameters - 1
                    If oSystem.ParameterType(nParam) <> EldeLin.enuParamType.enuParamTypeString Then
                        oSystem.ParameterValue(nParam) = afParams(nParam)
                    End If
                Next nParam

                oSignalsEx.AcceptableSignals = mnAcceptableSignals
                ' Signals cover records lWarmUp to lWarmUp + lBars - 1.
                oSystem.CreateSignals(lWarmUp, lWarmUp + lBars - 1, oDP, oSignalsEx, moIndicators)

                ' Force keeps a track even when the system gave no signal; such a track is added
                ' empty.
                If tSystemInfo.bForce Or oSignalsEx.NumberOfSignals > 0 Then
                    'Assign patterns to signals
                    If oSignalsEx.NumberOfSignals > 0 Then
                        With oSignalsEx
                            ' anSig holds one entry per record up to lWarmUp + lBars, built from
                            ' the sparse signal list.
                            Dim anSig() As Integer = OSUtility.modSignals.ConvertSignalsToArray(.ArrSignals, .ArrRecordNumbers, .NumberOfSignals, lWarmUp + lBars)
                            Dim tPatternInfo(anSig.Length - 1) As EldeLin.TypePatternSystemInfo

                            For nSignal = 0 To tPatternInfo.Length - 1
                                ' BinarySearch needs ArrRecordNumbers in ascending order; records
                                ' with a signal get that signal's pattern info tagged with the
                                ' system description, the rest keep a default entry.
                                Dim nPos As Integer = Array.BinarySearch(.ArrRecordNumbers, nSignal)
                                If nPos >= 0 Then
                                    tPatternInfo(nSignal) = .ArrPatternInfo(nPos)
                                    tPatternInfo(nSignal).sSystem = tSystemInfo.sDescription
                                End If
                            Next

                            '' Apply stops.
                            moStops.ApplyStops(oDP, anSig, Nothing, Nothing, lWarmUp + lBars, lWarmUp, lWarmUp + lBars - 1, True, False)

                            ' Stops were applied to anSig just above, so the track holds the
                            ' signals after stops.
                            oSignals.AddSystemRange(oPeriod.Periodicity, oPeriod.Compression, sName, True, tSystemInfo.bForce, System.Drawing.Color.White.ToArgb, lWarmUp, lBars, anSig, tPatternInfo)
                            '''''' Calculate trade stats.
                            oSignals.CalcTrackStatistics(oDP, CType(oDP, EldeLin.COTDPBase).TradePeriodPC.NumBarsPerYear, oSymbol, oDP.ProfitData, oPeriod.Periodicity, oPeriod.Compression, nTrack, tSettings.dBTEndDate, nPattern, lOptStartRec, lOptNumRec, lOptWarmUp, lOptBars)
                        End With
                    Else
                        oSignals.AddSystem(oPeriod.Periodicity, oPeriod.Compression, sName, True, tSystemInfo.bForce, System.Drawing.Color.White.ToArgb, 0, Nothing, Nothing, Nothing)
                    End If

                    ' Bookmark performace statistics.
                    oSignals.TrackStatistics(oPeriod.Periodicity, oPeriod.Compression, nTrack, tSettings.dBTEndDate, tStats)
                    ' The statistics carry a copy of the parameter set that produced the track.
                    ReDim tStats.resParm(afParams.Length - 1)
                    afParams.CopyTo(tStats.resParm, 0)
                    oSignals.SetTrackStatistics(oPeriod.Periodicity, oPeriod.Compression, nTrack, tSettings.dBTEndDate, tStats)

                    nTrack += 1
                End If

            End If
            If bSaveDateChanged Then
                ' Progress is reported as a percentage of systems processed, only once some
                ' optimization has happened. Example: with 3 systems, 33 is shown and the next
                ' threshold becomes 43, then 67 with threshold 77, then 100, which passes the Mod
                ' 10 test.
                nGlobalPctS = CInt(nSystem / mcolSystems.Count * 100)
                If nGlobalPctS Mod 10 = 0 Or nGlobalPctS > nGlobalPctPrevMax Then
                    If tSettings.nPass <> enuNeuralNetworkPass.enuAnalyze Then
                        EldeLin.modMain.goProcess.ProcessMajor = String.Format("{0}: Performing Global Optimization...", oDP.Symbol)
                    ElseIf tSettings.bFloatingBacktest And tSettings.bDynamicBacktest Then
                        EldeLin.modMain.goProcess.ProcessMajor = String.Format("{0}: {1} - Optimizing {2} {3} {4} ({5})%...", oDP.Symbol, msStrategyDisplayName, msUniqueID, sSystemName, OSUtility.modUtility.TIIf((oDP.Periodicity <= enuPeriodicity.enuPeriodMinutes), tSettings.dBTEndDate.ToString, tSettings.dBTEndDate.ToShortDateString), nGlobalPctS)
                    Else
                        EldeLin.modMain.goProcess.ProcessMajor = String.Format("{0}: {1} - Optimizing {2} {3} ({4})%...", oDP.Symbol, msStrategyDisplayName, msUniqueID, sSystemName, nGlobalPctS)
                    End If
                    nGlobalPctPrevMax = nGlobalPctS + 10
                End If
            End If

            ' Lets the process handle pending events after every system.
            EldeLin.modMain.goProcess.DoEvents(False)
        Next nSystem

        ' Saved only when a set came from optimizing on the analyze pass or from the global
        ' results; the last argument tells SaveResults whether Optimize.ini exists.
        If bUpdateResults Then
            'Save results to SystemStrategyResults Folder
            OSUtility.CStrategyBlockUtils.SaveResults(oResult, oDP.Periodicity, oDP.Compression, tSettings.dBTEndDate, _
                                            "Systems", tSettings, _
                                            colAllParameters, oSignals, _
                                            msStrategyDisplayName, OSUtility.modAppUtils.FileExists(OSUtility.modAppUtils.UserAppPath & "\Optimize.ini"))
        End If

        ' Once set, bOptimized stays True for the rest of the caller's run.
        tSettings.bOptimized = tSettings.bOptimized Or bSaveDateChanged Or bNeedToOptimize
        oSignals.TickCount(oDP.Periodicity, oDP.Compression) += 1
    End Sub

    ''' <summary>
    ''' Optimizes one system's flagged parameters on a copy of the data ending at the end of the
    ''' optimization window, writing the best set into tSystemInfo.afOptParam. The window is
    ''' computed as in RunSystems, and the optimizer calls SystemOptimizator for each candidate set,
    ''' reaching the system through oListArgs. Returns the optimizer's result.
    ''' </summary>
    Private Function OptimizeSystem(ByRef tSystemInfo As TypeSystemInfo, _
                                    ByVal oDP As EldeLin.CNSDPBase, _
                                    ByVal oSymbol As INSSymbol, _
                                    ByVal nStartRec As Integer, _
                                    ByVal nNumRec As Integer, _
                                    ByVal bIncremental As Boolean) As Boolean
        Dim oListArgs As New SortedList
        Dim oInfo As EldeLin.COTDPBase = Nothing
        Dim nNewStartRec As Integer
        Dim anSignals() As Integer
        Dim oSystem As CSystemBase = tSystemInfo.oSystem
        Dim nOptWarmUp As Integer
        Dim nOptBars As Integer
        Dim nToRec As Integer
        Dim nParam As Integer

        nNewStartRec = nStartRec
        nOptWarmUp = nNewStartRec - oSystem.WarmupPeriod(tSystemInfo.afMaxParam)
        If nOptWarmUp < 0 Then nOptWarmUp = 0
        nOptBars = nNumRec + (nStartRec - nOptWarmUp)
        If nOptWarmUp + nOptBars > oDP.NumRec Then nOptBars = oDP.NumRec - nOptWarmUp


        OptimizeSystem = False
        ' The data provider copy stops at nToRec, so the optimizer works only on records up to the
        ' end of the window.
        nToRec = nOptWarmUp + nOptBars

        ' Crée le DP dont on aura besoin
        oInfo = CType(oDP, CDP).Copy(nToRec)


        ReDim anSignals(nToRec - 1)

        ' Initialiser la list de paramètres requise par goOpti
        oListArgs.Add("SystemInfo", tSystemInfo)


        ' Seeds afOptParam with the defaults before the optimizer writes into it.
        tSystemInfo.afDefParam.CopyTo(tSystemInfo.afOptParam, 0)

        'Let's trace original parameters.
        If modMain.gtsOptimize.TraceInfo Then
            ' Trace output lists the default set, then the optimized set after the run.
            System.Diagnostics.Trace.WriteLine(oSymbol.Symbol & " - " & msUniqueID & "(" & oDP.Periodicity & ", " & oDP.Compression & "): " & tSystemInfo.sName & " system. Default parameters:")
            For nParam = 0 To tSystemInfo.oSystem.NumParameters - 1
                System.Diagnostics.Trace.WriteLine("Param-" & nParam & " = " & tSystemInfo.afDefParam(nParam))
            Next nParam
            System.Diagnostics.Trace.Indent()
        End If

        If bIncremental Then
            OptimizeSystem = COptimizator.OptimizeMultiParamsIncremental(moStops, False, oInfo, oSymbol, anSignals, Nothing, Nothing, nToRec, False, nOptWarmUp, nOptBars, mnOptimizeBy, tSystemInfo.abOptimize, tSystemInfo.afMinParam, tSystemInfo.afMaxParam, tSystemInfo.afIncParam, tSystemInfo.afDefParam, tSystemInfo.afOptParam, tSystemInfo.oSystem.NumParameters, AddressOf SystemOptimizator, oListArgs)
        Else
            OptimizeSystem = COptimizator.OptimizeMultiParamsExhaustive(moStops, False, oInfo, oSymbol, anSignals, Nothing, Nothing, nToRec, False, nOptWarmUp, nOptBars, mnOptimizeBy, tSystemInfo.abOptimize, tSystemInfo.afMinParam, tSystemInfo.afMaxParam, tSystemInfo.afIncParam, tSystemInfo.afDefParam, tSystemInfo.afOptParam, tSystemInfo.oSystem.NumParameters, AddressOf SystemOptimizator, oListArgs)
        End If

        If modMain.gtsOptimize.TraceInfo Then
            System.Diagnostics.Trace.Unindent()
            System.Diagnostics.Trace.WriteLine(tSystemInfo.sName & " system : Optimized parameters (" & OptimizeSystem.ToString & "):")
            For nParam = 0 To tSystemInfo.oSystem.NumParameters - 1
                System.Diagnostics.Trace.WriteLine("Param-" & nParam & " = " & tSystemInfo.afOptParam(nParam))
            Next nParam
        End If


    End Function

    ''' <summary>
    ''' Callback run by the optimizer for each candidate set: it sets the non-text parameters on the
    ''' shared system object, generates signals over the given records, and returns them as a
    ''' per-record array in anSig. Returns False, leaving anSig and nNumSig untouched, when the
    ''' system gives no signal.
    ''' </summary>
    Private Function SystemOptimizator(ByRef anSig() As Integer, _
                                ByRef nNumSig As Integer, _
                                ByVal oDP As EldeLin.CNSDPBase, _
                                ByVal nStartRec As Integer, _
                                ByVal nNumRec As Integer, _
                                ByVal oListArgs As SortedList, _
                                ByVal afParams() As Single) As Boolean
        ' Purpose : Subroutine used by the optimizator to determine the number of
        '           signals and their position generated with a set of trading differences

        Dim oSignalsEx As CSignalsExBase
        Dim nParam As Integer
        Dim tSystemInfo As TypeSystemInfo
        Dim oSystem As CSystemBase

        oSignalsEx = New OSUtility.CSignals

        ' The structure comes back from the list as a copy, but its oSystem and arrays are the
        ' same objects as in the caller.
        tSystemInfo = CType(oListArgs.Item("SystemInfo"), TypeSystemInfo)

        oSystem = tSystemInfo.oSystem

        'Set parameters
        For nParam = 0 To tSystemInfo.oSystem.NumParameters - 1
            If oSystem.ParameterType(nParam) <> EldeLin.enuParamType.enuParamTypeString Then
                oSystem.ParameterValue(nParam) = afParams(nParam)
            End If
        Next

        oSignalsEx.AcceptableSignals = mnAcceptableSignals


        ' Signals cover records nStartRec to nStartRec + nNumRec - 1 of the data the optimizer
        ' passes in.
        tSystemInfo.oSystem.CreateSignals(nStartRec, nStartRec + nNumRec - 1, oDP, oSignalsEx, moIndicators)
        If oSignalsEx.NumberOfSignals = 0 Then
            SystemOptimizator = False
        Else
            With oSignalsEx
                ' The array covers records 0 to nStartRec + nNumRec - 1.
                anSig = CType(OSUtility.modSignals.ConvertSignalsToArray(.ArrSignals, .ArrRecordNumbers, .NumberOfSignals, nStartRec + nNumRec), Integer())
                nNumSig = anSig.Length
            End With
            SystemOptimizator = (nNumSig > 0)
        End If
    End Function
#End Region

#Region "   Database Methods"

    ''' <summary>
    ''' Every check is evaluated, since And does not short-circuit, and the schema is rejected if
    ''' any fails. The expected columns, keys and field counts are those CreateSystemsTable and
    ''' CreateParametersTable produce, so the three must change together.
    ''' </summary>
    Private Sub ValidateTables(ByVal oConn As OSUtility.CADOConnection)
        If Not (oConn.FieldTypeCheck(msUniqueID & "_Systems", "Name", System.Data.OleDb.OleDbType.WChar, 255, True, False, Nothing) And _
                oConn.FieldTypeCheck(msUniqueID & "_Systems", "System", System.Data.OleDb.OleDbType.WChar, 255, True, False, Nothing) And _
                oConn.FieldTypeCheck(msUniqueID & "_Systems", "Description", System.Data.OleDb.OleDbType.WChar, 255, True, False, Nothing) And _
                oConn.FieldTypeCheck(msUniqueID & "_Systems", "Enabled", System.Data.OleDb.OleDbType.Boolean, 0, True, False, Nothing) And _
                oConn.FieldTypeCheck(msUniqueID & "_Systems", "Optimize", System.Data.OleDb.OleDbType.Boolean, 0, True, False, Nothing) And _
                oConn.FieldTypeCheck(msUniqueID & "_Systems", "Force", System.Data.OleDb.OleDbType.Boolean, 0, True, False, Nothing) And _
                oConn.PrimaryKeyCheck(msUniqueID & "_Systems", New String() {"Name"}) And _
                oConn.NumFieldCheck(msUniqueID & "_Systems", 6) And _
                oConn.FieldTypeCheck(msUniqueID & "_Parameters", "Name", System.Data.OleDb.OleDbType.WChar, 255, True, False, Nothing) And _
                oConn.FieldTypeCheck(msUniqueID & "_Parameters", "Parameter", System.Data.OleDb.OleDbType.Integer, 0, True, False, Nothing) And _
                oConn.FieldTypeCheck(msUniqueID & "_Parameters", "ParameterName", System.Data.OleDb.OleDbType.WChar, 255, True, False, Nothing) And _
                oConn.FieldTypeCheck(msUniqueID & "_Parameters", "Optimize", System.Data.OleDb.OleDbType.Boolean, 0, True, False, Nothing) And _
                oConn.FieldTypeCheck(msUniqueID & "_Parameters", "MinValue", System.Data.OleDb.OleDbType.Single, 0, True, False, Nothing) And _
                oConn.FieldTypeCheck(msUniqueID & "_Parameters", "MaxValue", System.Data.OleDb.OleDbType.Single, 0, True, False, Nothing) And _
                oConn.FieldTypeCheck(msUniqueID & "_Parameters", "Increment", System.Data.OleDb.OleDbType.Single, 0, True, False, Nothing) And _
                oConn.FieldTypeCheck(msUniqueID & "_Parameters", "DefaultValue", System.Data.OleDb.OleDbType.Single, 0, True, False, Nothing) And _
                oConn.PrimaryKeyCheck(msUniqueID & "_Parameters", New String() {"Name", "Parameter"}) And _
                oConn.NumFieldCheck(msUniqueID & "_Parameters", 8)) Then
            ' The raised error ends LoadSettings in its catch, where it is logged.
            Err.Raise(-1, "CSystemTestingBlock.ValidateTables", "The strategy database has an incorrect schema, and cannot be loaded!")
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when _Systems was missing. A missing _Parameters table on its own is
    ''' created empty and returns False; UpdateSystems then counts zero parameters per system and
    ''' re-adds them for compiled systems that have parameters.
    ''' </summary>
    Private Function CreateAllTables(ByVal oConn As OSUtility.CADOConnection) As Boolean
        If Not oConn.TableExists(msUniqueID & "_Systems") Then
            CreateSystemsTable(oConn)
            CreateAllTables = True
        End If
        If Not oConn.TableExists(msUniqueID & "_Parameters") Then CreateParametersTable(oConn)

    End Function

    Private Sub CreateSystemsTable(ByVal oConn As OSUtility.CADOConnection)
        Dim sSQL As String

        ' Name is the primary key, so InitSystems can use it as the mcolSystems key.
        sSQL = "CREATE TABLE [" & msUniqueID & "_Systems] (" & _
                "[Name]             TEXT(255) NOT NULL, " & _
                "[System]            TEXT(255) NOT NULL, " & _
                "[Description]       TEXT(255) NOT NULL, " & _
                "[Enabled]           BIT NOT NULL, " & _
                "[Optimize]          BIT NOT NULL, " & _
                "[Force]             BIT NOT NULL, " & _
                "Primary Key ([Name]))"

        oConn.ExecuteNonQuery(sSQL)
    End Sub

    Private Sub CreateParametersTable(ByVal oConn As OSUtility.CADOConnection)
        Dim sSQL As String
        ' The key pairs a system name with a parameter position, giving one row per parameter.
        sSQL = "CREATE TABLE [" & msUniqueID & "_Parameters] (" & _
                "[Name]             TEXT(255) NOT NULL, " & _
                "[Parameter]         INT NOT NULL, " & _
                "[ParameterName]     TEXT(255) NOT NULL, " & _
                "[Optimize]          BIT NOT NULL, " & _
                "[MinValue]          SINGLE NOT NULL, " & _
                "[MaxValue]          SINGLE NOT NULL, " & _
                "[Increment]         SINGLE NOT NULL, " & _
                "[DefaultValue]      SINGLE NOT NULL, " & _
                "Primary Key ([Name], [Parameter]))"

        oConn.ExecuteNonQuery(sSQL)
    End Sub

    ''' <summary>
    ''' Brings the stored tables in line with the installed systems. New tables get every
    ''' non-proprietary system, disabled with no flags, and the result is True. Existing tables lose
    ''' systems whose class is gone and orphan parameter rows, get parameters re-added where the
    ''' stored count differs for a compiled system, and gain rows for newly installed
    ''' non-proprietary systems. The result is then True when an enabled system was removed, orphan
    ''' parameters were deleted or parameters were re-added.
    ''' </summary>
    Private Function UpdateSystems(ByVal oConnection As OSUtility.CADOConnection, ByVal bNewlyCreating As Boolean) As Boolean
        Dim oOleDbDataReader As System.Data.Common.DbDataReader
        Dim sSystemName As String
        Dim sSystemClass As String
        Dim nIndex As Integer
        Dim sSQL As String
        Dim nParamCount As Integer

        Dim bDirty As Boolean

        If bNewlyCreating Then
            'Add all the systems
            Dim oSystem As CSystemBase
            For Each oSystem In modSDK.gcolAllSystemObjects.Values
                If Not oSystem.Proprietary Then
                    AddSystem(oConnection, oSystem, False, False, False)
                    AddSystemParameters(oConnection, oSystem, oSystem.ShortName)
                End If
            Next

            Return True
        End If

        ' Remove the systems that no longer exist
        oOleDbDataReader = oConnection.GetDataReader("SELECT [Name], System, Enabled FROM [" & msUniqueID & "_Systems] ORDER BY Name ASC")
        Do While oOleDbDataReader.Read
            sSystemName = oOleDbDataReader.GetString(0)
            sSystemClass = oOleDbDataReader.GetString(1)
            If Not modSDK.gcolAllSystems.ContainsKey(sSystemClass) Then
                ' Removing a disabled system does not mark the settings changed.
                If oOleDbDataReader.GetBoolean(2) Then bDirty = True
                oConnection.ExecuteNonQuery("DELETE * FROM [" & msUniqueID & "_Systems] WHERE [Name]=" & "'" & OSUtility.modDBUtils.SQLFixup(sSystemName) & "'")
                oConnection.ExecuteNonQuery("DELETE * FROM [" & msUniqueID & "_Parameters] WHERE [Name]=" & "'" & OSUtility.modDBUtils.SQLFixup(sSystemName) & "'")
            End If
        Loop


        ' The query below removes every parameter row whose Name has no system row, and reports a
        ' change when any was removed.
        oOleDbDataReader.Close()

        ' Delete all the parameters without a system
        If oConnection.ExecuteNonQuery("DELETE FROM [" & msUniqueID & "_Parameters] WHERE [Name] NOT IN (SELECT [Name] FROM [" & msUniqueID & "_Systems])") > 0 Then bDirty = True

        ' TL fills the nine placeholders with the table prefix. The LEFT JOIN gives a count of 0
        ' for systems without parameter rows. Example: a stored count of 3 for a compiled system
        ' that now has 4 parameters triggers a re-add.
        sSQL = TL("SELECT [%1_Systems].System, [%2_Systems].Name, COUNT([%3_Parameters].Parameter) AS NumParam " & _
                  "FROM [%4_Systems] LEFT JOIN [%5_Parameters] ON [%6_Systems].Name = [%7_Parameters].Name " & _
                  "GROUP BY [%8_Systems].System, [%9_Systems].Name", msUniqueID, msUniqueID, msUniqueID, msUniqueID, msUniqueID, msUniqueID, msUniqueID, msUniqueID, msUniqueID)

        oOleDbDataReader = oConnection.GetDataReader(sSQL)
        Do While oOleDbDataReader.Read
            'Check that the nr of parameters in table mathces the nr of parameters in the system. 
            'Otherwise we need to re-populate.
            sSystemClass = oOleDbDataReader.GetString(0)
            sSystemName = oOleDbDataReader.GetString(1)
            nParamCount = CInt(oOleDbDataReader.GetValue(2))
            ' The class was checked against gcolAllSystems above; the object itself comes from
            ' gcolAllSystemObjects.
            Dim oSystem As CSystemBase = CType(modSDK.gcolAllSystemObjects.Item(sSystemClass), CSystemBase)
            ' Systems that are not compiled are left alone, as InitSystems reads no parameter
            ' values for them.
            If nParamCount <> oSystem.NumParameters AndAlso oSystem.Compiled Then
                bDirty = True
                modOTError.Log(modLocalize.TL("Mismatch between number of parameters (%1) in table, and in the system (%2). Re-adding parameters for: %3", nParamCount, oSystem.NumParameters, sSystemName))
                AddSystemParameters(oConnection, oSystem, sSystemName)
            End If

        Loop
        oOleDbDataReader.Close()

        ' Add the missing systems
        Dim oData As System.Data.DataTable
        oData = oConnection.GetDataTable("SELECT System FROM [" & msUniqueID & "_Systems]", msUniqueID & "_Systems")
        Dim oDataView As New System.Data.DataView(oData)

        ' DataView.Find searches the sort column, so the view is sorted by System first.
        oDataView.Sort = "System ASC"
        oDataView.RowStateFilter = DataViewRowState.CurrentRows
        For nIndex = 0 To modSDK.gcolAllSystems.Count - 1
            sSystemClass = CType(modSDK.gcolAllSystems.GetKey(nIndex), String)
            If oDataView.Find(sSystemClass) < 0 Then
                Dim oSystem As CSystemBase
                oSystem = CType(modSDK.gcolAllSystemObjects.Item(sSystemClass), CSystemBase)
                If Not oSystem.Proprietary Then
                    ' A system added to an existing table starts disabled; for a confirmation
                    ' block it is forced and not optimized, otherwise optimized and not forced.
                    AddSystem(oConnection, oSystem, False, mbUsedForConfirmation, Not mbUsedForConfirmation)
                    AddSystemParameters(oConnection, oSystem, oSystem.ShortName)
                End If
            End If
        Next

        If oData IsNot Nothing Then oData.Dispose()
        If oDataView IsNot Nothing Then oDataView.Dispose()

        Return bDirty
    End Function

    Private Sub AddSystem(ByVal oConnection As OSUtility.CADOConnection, _
                          ByVal oSystem As CSystemBase, _
                          ByVal bEnable As Boolean, _
                          ByVal bForce As Boolean, _
                          ByVal bOptimize As Boolean)
        Dim sSQL As String

        ' Both Name and System get the ShortName, and the three flags are written as 1 or 0 in the
        ' column order Enabled, Optimize, Force.
        sSQL = "INSERT INTO [" & msUniqueID & "_Systems] ([Name], [System], [Description], [Enabled], [Optimize], [Force]) " & _
                "VALUES (" & _
                "'" & OSUtility.modDBUtils.SQLFixup(oSystem.ShortName) & "', " & _
                "'" & OSUtility.modDBUtils.SQLFixup(oSystem.ShortName) & "', " & _
                "'" & OSUtility.modDBUtils.SQLFixup(oSystem.Name) & "', " & _
                IIf(bEnable, "1,", "0,") & _
                IIf(bOptimize, "1,", "0,") & _
                IIf(bForce, "1", "0") & ")"
        oConnection.ExecuteNonQuery(sSQL)
    End Sub

    Private Sub AddSystemParameters(ByVal oConnection As OSUtility.CADOConnection, ByVal oSystem As CSystemBase, ByVal sName As String)
        Dim nCount As Integer
        Dim sSQL As String

        ' Existing rows for the name are deleted first, so the inserts below cannot clash with the
        ' Name, Parameter key.
        sSQL = "DELETE FROM [" & msUniqueID & "_Parameters] WHERE [Name]='" & OSUtility.modDBUtils.SQLFixup(sName) & "'"
        oConnection.ExecuteNonQuery(sSQL)
        ' One row per parameter, keyed by its position nCount; text values go through SQLFixup and
        ' numbers through NumericToUS before entering the SQL text.
        For nCount = 0 To oSystem.NumParameters - 1
            sSQL = "INSERT INTO [" & msUniqueID & "_Parameters] " & _
                    "([Name], [Parameter], [ParameterName], [Optimize], [MinValue], [MaxValue], [Increment], [DefaultValue]) " & _
                    "VALUES (" & _
                    "'" & OSUtility.modDBUtils.SQLFixup(sName) & "', " & _
                    nCount & ", " & _
                    "'" & OSUtility.modDBUtils.SQLFixup(oSystem.ParameterName(nCount)) & "', " & _
                    oSystem.ParameterOptimized(nCount) & ", " & _
                    OSUtility.modDBUtils.NumericToUS(oSystem.ParameterMinValue(nCount)) & ", " & _
                    OSUtility.modDBUtils.NumericToUS(oSystem.ParameterMaxValue(nCount)) & ", " & _
                    OSUtility.modDBUtils.NumericToUS(oSystem.ParameterIncrementValue(nCount)) & ", " & _
                    OSUtility.modDBUtils.NumericToUS(oSystem.ParameterFixedValue(nCount)) & ")"
            oConnection.ExecuteNonQuery(sSQL)
        Next
    End Sub

    ''' <summary>
    ''' Replaces both tables and the relation with fresh copies from the database. The system order
    ''' here becomes the order of mcolSystems and of the tracks; parameter rows are ordered by Name
    ''' and Parameter so each system's child rows come in parameter position order.
    ''' </summary>
    Private Sub LoadSystemsData(ByVal oConnection As OSUtility.CADOConnection)
        If mdtSystems IsNot Nothing Then mdtSystems.Dispose()
        If mdtParameters IsNot Nothing Then mdtParameters.Dispose()
        If mdsData IsNot Nothing Then mdsData.Dispose()

        mdtSystems = oConnection.GetDataTable("SELECT * FROM [" & msUniqueID & "_Systems] ORDER BY Enabled ASC, Name ASC", msUniqueID & "_Systems")
        mdtParameters = oConnection.GetDataTable("SELECT * FROM [" & msUniqueID & "_Parameters] ORDER BY Name ASC, Parameter ASC", msUniqueID & "_Parameters")

        mdsData = OSUtility.CADOConnection.ConnectTables("Systems", mdtSystems, "Name", mdtParameters, "Name")
    End Sub

    ''' <summary>
    ''' Rebuilds mcolSystems from mdtSystems, keyed by row Name. A row is included when its system's
    ''' LibraryID is 0 or AuthorizedSystem approves that library. Every row's class must exist in
    ''' modSDK.gcolAllSystemObjects.
    ''' </summary>
    Private Sub InitSystems()
        Dim tSystemInfo As TypeSystemInfo
        Dim nSystem As Integer
        Dim nParam As Integer
        Dim oSystemRow As System.Data.DataRow
        Dim oParamRow As System.Data.DataRow
        Dim oSystem As CSystemBase
        Dim sClass As String
        Dim nNumParam As Integer

        mbHasSystemsEnabled = False

        mcolSystems = New Collection
        ' Collections
        For nSystem = 0 To mdtSystems.Rows.Count - 1
            ' System?
            sClass = CType(mdtSystems.Rows(nSystem).Item("System"), String)
            oSystem = CType(modSDK.gcolAllSystemObjects.Item(sClass), CSystemBase)
            If oSystem.LibraryID = 0 OrElse modMain.goSecurity.AuthorizedSystem(oSystem.LibraryID) Then
                oSystemRow = mdtSystems.Rows(nSystem)
                tSystemInfo = New TypeSystemInfo(oSystem)
                tSystemInfo.sName = CType(oSystemRow.Item("Name"), String)
                tSystemInfo.sDescription = CType(oSystemRow.Item("Description"), String)
                tSystemInfo.bEnabled = CType(oSystemRow.Item("Enabled"), Boolean)
                ' bAuthorized is asked again even for LibraryID 0, and RunSystems needs it True to
                ' generate a track.
                tSystemInfo.bAuthorized = modMain.goSecurity.AuthorizedSystem(oSystem.LibraryID)
                tSystemInfo.bForce = CType(oSystemRow.Item("Force"), Boolean)
                tSystemInfo.bOptimize = CType(oSystemRow.Item("Optimize"), Boolean)

                nNumParam = oSystem.NumParameters
                ' With zero parameters the arrays are empty, not Nothing, so callers can read
                ' their Length.
                ReDim tSystemInfo.abOptimize(nNumParam - 1)
                ReDim tSystemInfo.afDefParam(nNumParam - 1)
                ReDim tSystemInfo.afOptParam(nNumParam - 1)
                ReDim tSystemInfo.afMinParam(nNumParam - 1)
                ReDim tSystemInfo.afMaxParam(nNumParam - 1)
                ReDim tSystemInfo.afIncParam(nNumParam - 1)

                ' Values stay 0 for systems that are not compiled and for text or choice
                ' (enumeration) parameters.
                If oSystem.Compiled Then
                    For nParam = 0 To nNumParam - 1
                        If Not (oSystem.ParameterType(nParam) = enuParamType.enuParamTypeString) And Not (oSystem.ParameterType(nParam) = EldeLin.enuParamType.enuParamTypeEnum) Then
                            ' The parameter row is taken by position, which assumes the child rows
                            ' are in Parameter order and that there are at least NumParameters of
                            ' them.
                            oParamRow = oSystemRow.GetChildRows("Systems")(nParam)
                            tSystemInfo.abOptimize(nParam) = CType(oParamRow.Item("Optimize"), Boolean)
                            tSystemInfo.afDefParam(nParam) = CType(oParamRow.Item("DefaultValue"), Single)
                            tSystemInfo.afMinParam(nParam) = CType(oParamRow.Item("MinValue"), Single)
                            tSystemInfo.afMaxParam(nParam) = CType(oParamRow.Item("MaxValue"), Single)
                            tSystemInfo.afIncParam(nParam) = CType(oParamRow.Item("Increment"), Single)
                        End If
                    Next nParam
                End If
                mcolSystems.Add(tSystemInfo, tSystemInfo.sName)

                mbHasSystemsEnabled = mbHasSystemsEnabled Or tSystemInfo.bEnabled
            End If
        Next nSystem
    End Sub

    ''' <summary>
    ''' Writes the keys ApplySettings reads, with enums stored as integers. Used when saving, when
    ''' serializing, and to build the before and after snapshots GetValuesFromUI compares.
    ''' </summary>
    Friend Sub SaveINISettings(ByVal oIni As OSUtility.CIni)
        oIni.SaveData("General", "Symbol", msSymbol)
        oIni.SaveData("General", "TimeFrame", mnTimeframe)
        oIni.SaveData("General", "HigherTimeframesMethod", CInt(mnHigherTimeframesMethod))
        oIni.SaveData("General", "AcceptableSignals", CInt(mnAcceptableSignals))
        ctlOptimizationMetrics.SaveSettings(oIni, moStopNBar, moStopNPP, mbReversingSignals, mnOptimizeBy)
        oIni.SaveData("General", "SettingsDate", mdSettingsDate)
    End Sub

#End Region


#Region "   UI - User Interaction"

    ''' <summary>
    ''' Empty, so a plain left click on the vote label has no effect.
    ''' </summary>
    Private Sub DoAssistant()

    End Sub

    ''' <summary>
    ''' Opens the probe dialog for record nRec of oDP; a record outside 0 to NumRec - 1 opens
    ''' nothing. nLookBack is never assigned and stays 0.
    ''' </summary>
    Private Sub DoVoteProbe(ByVal oSignals As CVotingSignalsBase, ByVal dBTEndDate As Date, ByVal oDP As CNSDPBase, ByVal nRec As Integer)
        Dim frmTestingProbe As frmBlockSystemTestingProbe
        Dim ctlVoteTestingProbe As ctlBlockSystemTestingProbe
        Dim nLookBack As Integer

        If nRec > oDP.NumRec - 1 Or nRec < 0 Then
            'We currently return nothing as there are no signals and the command is disabled.
            Exit Sub
        End If

        'Stats are not reported for the right date, we do not know why
        frmTestingProbe = New frmBlockSystemTestingProbe(ctlVoteTestingProbe)
        SetupVoteProbe(ctlVoteTestingProbe, oSignals, dBTEndDate, oDP, nRec, nLookBack)

        frmTestingProbe.ShowDialog()
        frmTestingProbe.Dispose()

    End Sub

    ''' <summary>
    ''' Forwards to the probe control.
    ''' </summary>
    Friend Sub SetupVoteProbe(ByRef oSystemTestingProbe As ctlBlockSystemTestingProbe, ByVal oSignals As CVotingSignalsBase, ByVal dBTEndDate As Date, ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal nLookBack As Integer)
        oSystemTestingProbe.SetupVoteProbe(oSignals, dBTEndDate, oDP, nRec, nLookBack)
    End Sub

#End Region

End Class
