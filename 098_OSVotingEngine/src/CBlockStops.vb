' Holds the "Orders" block of a strategy: four DataTables (stops, stop parameters, entry
' parameters, re-entry parameters) plus entry, exit and re-entry execution settings. LoadSettings
' opens the strategy database, creates any missing tables, checks the version, validates, updates
' and loads the stops, then ApplySettings rebuilds the execution settings and stop objects from a
' CIni. SaveSettings writes the tables back to tables named msUniqueID & "_Stops", "_Parameters",
' "_EntryParameters" and "_ReEntryParameters". EditSettingsEx edits copies of the tables in a
' dialog and swaps them in only on OK. mbDirty and mdSettingsDate, shared across these methods,
' track unsaved changes and when the settings last changed.
Option Strict Off
Option Explicit On

Imports System.IO
Imports EldeLin.modGlobals
Imports System.Runtime.Serialization
Imports System.Runtime.InteropServices
Imports System.Security.Permissions
Imports System.ComponentModel
Imports EldeLin
Imports OSUtility
Imports OSUtility.modUtilityMain

<Serializable()>
Partial Public Class CBlockStops
    Inherits CStrategyBlockBase
    Implements IDisposable, ISerializable

    Private msLastSymbol As String

    ''' <summary>
    ''' Exit cache: the array starts empty in the constructor, and caching is switched by
    ''' mbCacheExits, which the constructor copies from gbCacheExits.
    ''' </summary>
    Private matExits() As tCachedExits
    Private mnNumCachedExits As Integer
    Private mbCacheExits As Boolean

    Private mbUseEntries As Boolean
    ''' <summary>
    ''' Values are TypeStopInfo records; the Stops property reads only their oStop members. The
    ''' constructor creates the list empty.
    ''' </summary>
    Private mcolStops As SortedList
    Private mbReversingSignals As Boolean

    ''' <summary>
    ''' Execution settings. ApplySettings refills them through the Init* methods, and the edit
    ''' dialog writes them back on OK; they are stored through the CIni, not as table rows.
    ''' </summary>
    Private mtEntryExecution As TypeEntryExecution
    Private mtExitExecution As TypeExitExecution
    Private mtReEntryExecution As TypeReEntryExecution

    ''' <summary>
    ''' In-memory copies of the four per-block database tables; mdsData ties mdtStops to
    ''' mdtParameters on their "Stop" columns and is rebuilt wherever those tables are replaced.
    ''' </summary>
    Private mdtStops As DataTable
    Private mdtParameters As DataTable
    Private mdtEntryParameters As DataTable
    Private mdtReEntryParameters As DataTable
    Private mdsData As DataSet

    Private moVote As CBlockVoting
    ' Path/display name of strategy file
    Private msStrategyPath As String
    Private msStrategyDisplayName As String
    ' Password of strategy file
    Private msStrategyPassWord As String

    ''' <summary>
    ''' mbMechanicalExits is set True at construction; mbAIStrategy is taken from
    ''' goVote.IsAIStrategy each time LoadSettings runs.
    ''' </summary>
    Private mbMechanicalExits As Boolean
    Private mbAIStrategy As Boolean


#Region "Serialization"
    ''' <summary>
    ''' A new block has empty stop tables (LoadSettings fills them from the strategy), the
    ''' exits and re-entries LoadSettings gives when nothing is stored, entries on the close for
    ''' both sides (the fallback InitEntryExecution uses) without entry parameters, no stops until
    ''' AddStop or LoadSettings installs them, the voting block for its child signals, entries in
    ''' use, and exit caching as the strategy manager set it (gbCacheExits).
    ''' </summary>
    Public Sub New()
        ' A CIni with no strategy path; the OptimizeBy lookup passes net profit as its default
        ' value.
        Dim oIni As New CIni

        mdtStops = New DataTable
        mdtParameters = New DataTable
        mdtEntryParameters = New DataTable
        mdtReEntryParameters = New DataTable
        matExits = New tCachedExits() {}

        moVote = New CBlockVoting
        mbUseEntries = True
        mbCacheExits = gbCacheExits

        ' The entry name is built from enum member names, so the defaults give
        ' "Entry_enuMarketOnClose_enuBoth".
        With mtEntryExecution
            .mnExecution = enumEntryExecution.enuMarketOnClose
            .mnEnterTrades = enumEnterTrades.enuBoth
            .mnOptimizeBy = CType(oIni.LoadData("General", "OptimizeBy", CInt(enuCalculationType.enuCalculationTypeNetProfit)), enuCalculationType)
            .msName = "Entry_" & .mnExecution.ToString() & "_" & .mnEnterTrades.ToString()
            .bEnabled = True
            ' Bounds of -1 give zero-length arrays rather than Nothing, so code that walks these
            ' parameter arrays sees no entry parameters instead of a null array.
            ReDim .abOptimize(-1), .afDefParam(-1), .afOptParam(-1), .afMinParam(-1), .afMaxParam(-1), .afIncParam(-1)
        End With
        Me.InitExitExecution(oIni)
        Me.InitReEntryExecution(oIni)
        mcolStops = New SortedList
        mbMechanicalExits = True

        ' A freshly built block has never been saved, so it starts dirty.
        mbDirty = True
    End Sub

    ''' <summary>
    ''' Runs the default constructor first so every field has its defaults before the stored tables
    ''' replace the empty ones.
    ''' </summary>
    Protected Sub New(ByVal oData As SerializationInfo, ByVal oContext As StreamingContext)
        Me.New()

        mdtStops = oData.GetValue("mdtStops", GetType(DataTable))
        mdtParameters = oData.GetValue("mdtParameters", GetType(DataTable))
        mdtEntryParameters = oData.GetValue("mdtEntryParameters", GetType(DataTable))
        mdtReEntryParameters = oData.GetValue("mdtReEntryParameters", GetType(DataTable))

        ' The DataSet link between stops and parameters is not serialized, so it is rebuilt from
        ' the two restored tables.
        mdsData = CADOConnection.ConnectTables("Parameters", mdtStops, "Stop", mdtParameters, "Stop")

        ' Execution settings and the settings date come back inside the stored CIni; ApplySettings
        ' reruns the Init* methods and InitStops against it.
        Dim oIni As CIni = oData.GetValue("oIni", GetType(CIni))
        Me.ApplySettings(oIni)

        ' A block restored this way is marked dirty and stamped with the current time, so it
        ' counts as changed until saved.
        mbDirty = True
        mdSettingsDate = Now
    End Sub

    ''' <summary>
    ''' Writes only the four tables and a CIni filled by SaveINISettings; mdsData, mcolStops and the
    ''' exit cache are not stored and are rebuilt by the deserializing constructor.
    ''' </summary>
    <SecurityPermission(SecurityAction.Demand, SerializationFormatter:=True)>
    Protected Overloads Sub GetObjectData(ByVal oData As SerializationInfo, ByVal oContext As StreamingContext)
        Dim oIni As New CIni

        oData.AddValue("mdtStops", mdtStops, GetType(DataTable))
        oData.AddValue("mdtParameters", mdtParameters, GetType(DataTable))
        oData.AddValue("mdtEntryParameters", mdtEntryParameters, GetType(DataTable))
        oData.AddValue("mdtReEntryParameters", mdtReEntryParameters, GetType(DataTable))
        Me.SaveINISettings(oIni)
        oData.AddValue("oIni", oIni, GetType(CIni))
    End Sub
#End Region
    ''' <summary>
    ''' ISerializable entry point; forwards to the protected overload above so both paths write the
    ''' same four tables and CIni.
    ''' </summary>
    Private Sub ISerializable_GetObjectData(ByVal oData As SerializationInfo, ByVal oContext As StreamingContext) Implements ISerializable.GetObjectData
        Me.GetObjectData(oData, oContext)
    End Sub

    'The stops created in memory
    Friend ReadOnly Property Stops As List(Of CStopBase)
        Get
            ' Builds a new list on every call in the SortedList's key order, leaving out entries
            ' whose oStop is Nothing, so callers cannot change mcolStops through it.
            Dim colList As New List(Of CStopBase)

            For Each vStopInfo As Object In mcolStops.Values
                Dim oStopInfo As TypeStopInfo = vStopInfo
                If oStopInfo.oStop IsNot Nothing Then
                    colList.Add(oStopInfo.oStop)
                End If
            Next

            Return colList

        End Get
    End Property

#Region "Block Properties"
    ''' <summary>
    ''' Fixed display name; it does not depend on the block's settings.
    ''' </summary>
    Overrides Function Name() As String
        Dim sNativeInfo As String = String.Empty
        Try
            Name = "Orders"

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)

        End Try

    End Function

    ''' ------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Returns a short description for the block
    ''' </summary>
    ''' ------------------------------------------------------------------------------------------------
    Overrides Function Description() As String
        Dim sMsg As String
        Dim nActiveStops As Integer
        Dim sNativeInfo As String = String.Empty

        Try
            ' Fallback text "0 Stops", returned when exits are not market reversal and no stop row
            ' is enabled; in that case the execution type label is dropped.
            sMsg = TL("%1 Stops", "0")

            Dim sType As String = ""
            ' Execution types not listed here leave the label empty.
            Select Case mtEntryExecution.mnExecution
                Case enumEntryExecution.enuLimitRange : sType = TL("Limit Range")
                Case enumEntryExecution.enuMarketOnClose : sType = TL("Market on Close")
                Case enumEntryExecution.enuMarketOnOpen : sType = TL("Market on Open")
                Case enumEntryExecution.enuMarketRange : sType = TL("Market Range")
                Case enumEntryExecution.enuSWLevel : sType = TL("Signal Watch Level")
            End Select

            ' Appends "(R)" when trades re-enter after an exit.
            If mtReEntryExecution.mnExecution = enumReEntryExecution.enuReEnter Then
                sType &= TL(" (R)")
            End If

            ' With market-reversal exits the stop table is not examined, so the text is the entry
            ' label plus "Market Reversal".
            If mtExitExecution.mnExecution = enumExitExecution.enuMarketReversal Then
                sType &= vbNewLine & TL("Market Reversal")

            Else
                If mdtStops IsNot Nothing Then
                    For Each oDataRow As DataRow In mdtStops.Rows
                        ' Deleted rows are skipped because reading a field of a deleted DataRow
                        ' throws.
                        If oDataRow.RowState <> DataRowState.Deleted Then
                            If oDataRow("Enabled") Then
                                nActiveStops += 1
                            End If
                        End If
                    Next oDataRow
                End If

                ' Examples: no enabled stops gives "0 Stops"; three enabled stops with
                ' market-on-close entry give "Market on Close", a new line, then "3 Stops";
                ' exactly one gives its details from GetStopDetails.
                If nActiveStops = 0 Then
                    Return sMsg
                ElseIf nActiveStops > 1 Then
                    sType &= vbNewLine & TL("%1 Stops", nActiveStops.ToString)
                Else
                    sType &= vbNewLine & GetStopDetails(mdtStops)
                End If
            End If

            Description = sType

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)

        End Try

    End Function

    ''' ------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' A description of what the block does
    ''' </summary>
    ''' ------------------------------------------------------------------------------------------------
    Overrides Function LongDescription() As String
        Dim sNativeInfo As String = String.Empty
        Try
            LongDescription = "Evaluates signals and executes orders"

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)

        End Try

    End Function

    ''' <summary>
    ''' An empty symbol and, below, a zero timeframe: the block carries no instrument or bar period
    ''' of its own.
    ''' </summary>
    Overrides ReadOnly Property Symbol() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Symbol = ""

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)

            End Try
        End Get
    End Property

    Overrides ReadOnly Property Timeframe() As Integer
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Timeframe = 0

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)

            End Try
        End Get
    End Property

    ''' <summary>
    ''' Block capabilities: several inputs may connect, it has a vote but no tracks or filters, and
    ''' it may end a strategy.
    ''' </summary>
    Overrides ReadOnly Property AcceptsMultipleConnections() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                AcceptsMultipleConnections = True

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)

            End Try
        End Get
    End Property

    Overrides ReadOnly Property HasTracks() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                HasTracks = False

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)

            End Try

        End Get
    End Property

    Overrides ReadOnly Property HasVote() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                HasVote = True

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)

            End Try
        End Get
    End Property

    Overrides ReadOnly Property HasFilters() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                HasFilters = False

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)

            End Try
        End Get
    End Property

    Overrides ReadOnly Property AllowedAsLastBlock() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                AllowedAsLastBlock = True

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)

            End Try
        End Get
    End Property
#End Region

#Region "Block Settings"
    ''' <summary>
    ''' Passes Nothing for both database objects, so the overload below opens its own connection
    ''' from the path.
    ''' </summary>
    Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String)
        Dim sNativeInfo As String = String.Empty
        Try
            Me.LoadSettings(sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, Nothing, Nothing)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)

        End Try
    End Sub

    Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String, ByVal oDB As dao.Database, ByVal oADOConn As System.Data.OleDb.OleDbConnection)
        Dim sNativeInfo As String = String.Empty
        Dim oConn As CADOConnection = Nothing
        Try
            ' Or evaluates both sides; the open DAO database's name is used as the path only when
            ' both the DAO database and the ADO connection are given, otherwise the path argument
            ' is used.
            If oDB Is Nothing Or oADOConn Is Nothing Then
                msStrategyPath = sStrategyPath
            Else
                msStrategyPath = oDB.Name
            End If
            ' The file name without folder or extension; it labels progress and is what
            ' IsAIStrategy is checked against.
            msStrategyDisplayName = Path.GetFileNameWithoutExtension(msStrategyPath)
            goProcess.ProcessMajor = TL("Loading: %1: %2", msStrategyDisplayName, msUniqueID)
            msStrategyPassWord = sStrategyPassWord

            Dim oIni As New CIni(msStrategyPath, msUniqueID, sStrategyPassWord, oDB)

            ' Load the settings from the database
            If oDB Is Nothing Or oADOConn Is Nothing Then
                ' Without caller-supplied connections, a new OLE DB connection is opened on the
                ' strategy file using the stored password; otherwise the caller's connection is
                ' wrapped.
                oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msStrategyPath, msStrategyPassWord)
            Else
                oConn = New CADOConnection(oADOConn)
            End If
            ' A wrapped connection may already be open, so it is opened only when closed.
            If oConn.State = ConnectionState.Closed Then
                oConn.Open()
            End If

            ' Create any new tables required
            Dim bNewTrackStops As Boolean
            ' True only when the _Stops table did not exist and was just created; UpdateStops
            ' receives it as a flag.
            bNewTrackStops = Me.CreateAllTables(oConn)

            'Check the version number, if it is different from the latest then upgrade
            Me.CheckVersion(oIni, oConn, sResultsPath)

            ' Make sure that all tables are good!
            Me.ValidateTables(oConn)

            ' Update the settings in the table where applicable
            If Me.UpdateStops(oConn, bNewTrackStops) Then oIni.SaveData("General", "SettingsDate", Now)

            Me.LoadStops(oConn)

            ' The connection is closed, disposed and set to Nothing before ApplySettings, which
            ' works from the CIni and the loaded tables; the Nothing lets the Finally block skip
            ' it.
            oConn.Close()
            oConn.Dispose()
            oConn = Nothing

            Me.ApplySettings(oIni)
            ' Block has just been added to the strategy
            If mdSettingsDate = #1/1/1970# Then
                mdSettingsDate = Now
                oIni.SaveData("General", "SettingsDate", mdSettingsDate)
            End If

            mbAIStrategy = goVote.IsAIStrategy(msStrategyDisplayName)

            oIni.Dispose()

            ' Settings were just read from the file, so nothing is unsaved.
            mbDirty = False

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)

        Finally
            ' Closes and disposes the connection only when the Try body failed before releasing
            ' it.
            If oConn IsNot Nothing Then
                If oConn.State <> ConnectionState.Closed Then oConn.Close()
                oConn.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the _Stops table had to be created; the other three tables are
    ''' created when missing but do not affect the result, which otherwise stays False.
    ''' </summary>
    Private Function CreateAllTables(ByVal oConn As CADOConnection) As Boolean
        If Not oConn.TableExists(msUniqueID & "_Stops") Then
            Me.CreateStopsTable(oConn)
            CreateAllTables = True
        End If
        If Not oConn.TableExists(msUniqueID & "_Parameters") Then
            Me.CreateParametersTable(oConn)
        End If
        If Not oConn.TableExists(msUniqueID & "_EntryParameters") Then
            Me.CreateEntryParametersTable(oConn)
        End If
        If Not oConn.TableExists(msUniqueID & "_ReEntryParameters") Then
            Me.CreateReEntryParametersTable(oConn)
        End If

    End Function

    ''' <summary>
    ''' Shared by LoadSettings, the normal save path and deserialization: execution settings are
    ''' read from the CIni before InitStops builds the stop objects, and the settings date comes
    ''' last.
    ''' </summary>
    Private Sub ApplySettings(ByVal oIni As CIni)
        Me.InitEntryExecution(oIni)
        Me.InitExitExecution(oIni)
        Me.InitReEntryExecution(oIni)

        Me.InitStops()

        mdSettingsDate = oIni.LoadData("General", "SettingsDate", #1/1/1970#)
    End Sub

    Overrides Sub SaveSettings(ByVal sPath As String, ByVal bReSave As Boolean)
        Dim oConn As CADOConnection
        Dim oIni As CIni
        Dim sSQL As String
        Dim sNativeInfo As String = String.Empty

        Try
            ' Open a file connection
            oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sPath)

            ' Create the settings file
            oIni = New CIni(sPath, msUniqueID)
            goProcess.ProcessMajor = TL("Saving: %1: %2", Path.GetFileNameWithoutExtension(sPath), msUniqueID)

            ' The date is updated before either branch calls SaveINISettings, and only when
            ' something changed.
            If mbDirty Then
                mdSettingsDate = Now
            End If

            ' Re-save branch: missing tables are created on a briefly opened connection, then each
            ' table passes through CopyAdd before Update; unlike the normal branch, stops are not
            ' reloaded and settings are not reapplied afterwards.
            If bReSave Then
                oConn.Open()

                Me.CreateAllTables(oConn)

                oConn.Close()

                ' Update data onto file
                sSQL = "SELECT * FROM [" & msUniqueID & "_Stops] ORDER BY Name ASC"
                oConn.Update(CADOConnection.CopyAdd(mdtStops), sSQL)
                sSQL = "SELECT * FROM [" & msUniqueID & "_Parameters] ORDER BY Name ASC"
                oConn.Update(CADOConnection.CopyAdd(mdtParameters), sSQL)
                sSQL = "SELECT * FROM [" & msUniqueID & "_EntryParameters] ORDER BY Name ASC"
                oConn.Update(CADOConnection.CopyAdd(mdtEntryParameters), sSQL)
                sSQL = "SELECT * FROM [" & msUniqueID & "_ReEntryParameters] ORDER BY Name ASC"
                oConn.Update(CADOConnection.CopyAdd(mdtReEntryParameters), sSQL)

                Me.SaveINISettings(oIni)

            Else
                ' Update data onto file
                sSQL = "SELECT * FROM [" & msUniqueID & "_Stops] ORDER BY Name ASC"
                ' Normal branch: tables are written as they are, then stops are reloaded from the
                ' file and the settings reapplied so the in-memory objects match what was written.
                oConn.Update(mdtStops, sSQL)
                sSQL = "SELECT * FROM [" & msUniqueID & "_Parameters] ORDER BY Name ASC"
                oConn.Update(mdtParameters, sSQL)
                sSQL = "SELECT * FROM [" & msUniqueID & "_EntryParameters] ORDER BY Name ASC"
                oConn.Update(mdtEntryParameters, sSQL)
                sSQL = "SELECT * FROM [" & msUniqueID & "_ReEntryParameters] ORDER BY Name ASC"

                oConn.Update(mdtReEntryParameters, sSQL)

                Me.LoadStops(oConn)
                Me.SaveINISettings(oIni)
                Me.ApplySettings(oIni)

            End If

            oIni.Dispose()
            ' Both branches end with the block counted as saved.
            mbDirty = False

            oConn.Dispose()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)

        End Try

    End Sub

    ''' <summary>
    ''' Forwards with no parameter or block delegate, so the dialog gets no strategy finder
    ''' callback.
    ''' </summary>
    Overrides Function EditSettings(ByVal sProfileName As String, ByVal sStrategyPath As String, ByVal delAddBlock As DelegateAddStrategyMakerBlock) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            EditSettings = EditSettingsEx(sProfileName, sStrategyPath, Nothing, Nothing)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)

        End Try

    End Function

    Overrides Function EditSettingsEx(ByVal sProfileName As String, ByVal sPath As String, ByVal delAddParam As DelegateAddStrategyFinderParameter, ByVal delAddBlock As DelegateAddStrategyMakerBlock) As Boolean
        Dim frmSet As frmBlockStops
        Dim dtStops As DataTable
        Dim dtParameters As DataTable
        Dim dtEntryParameters As DataTable
        Dim dtReEntryParameters As DataTable
        Dim dsData As DataSet
        Dim oIni1 As New CIni
        Dim oIni2 As New CIni
        Dim sNativeInfo As String = String.Empty

        Try
            frmSet = New frmBlockStops

            mdelAddParam = delAddParam

            ' The dialog edits copies; on Cancel the block's own tables, and its dirty state, stay
            ' as they were.
            dtStops = mdtStops.Copy
            dtParameters = mdtParameters.Copy
            dtEntryParameters = mdtEntryParameters.Copy
            dtReEntryParameters = mdtReEntryParameters.Copy
            ' The dataset is built over the copies so the dialog edits linked stop and parameter
            ' rows.
            dsData = CADOConnection.ConnectTables("Parameters", dtStops, "Stop", dtParameters, "Stop")

            ' Does this block allow settings to be edited?
            frmSet.BlockReadOnly = Me.BlockReadOnly

            ' Initialize form 
            Dim oAddStrategyFinderParameters As DelegateAddStrategyFinderParameter = Nothing
            ' A strategy finder callback reaches the dialog only when the caller passed one.
            If mdelAddParam IsNot Nothing Then
                oAddStrategyFinderParameters = New DelegateAddStrategyFinderParameter(AddressOf MyBase.AddStrategyFinderParameters)
            End If

            ' Load the existing INI settings
            Me.SaveINISettings(oIni1)

            frmSet.Initialize(sPath, msUniqueID, _
                    mtEntryExecution.mnEnterTrades, mtEntryExecution.mnExecution, mtEntryExecution.mnOptimizeBy, _
                    mtExitExecution.mnExecution, mtExitExecution.mnOptimizeBy, _
                    mtReEntryExecution.mnExecution, mtReEntryExecution.mnOptimizeBy, _
                dtStops, dtParameters, dtEntryParameters, dtReEntryParameters, oAddStrategyFinderParameters)

            ' Didn't click the cancel command?
            If frmSet.ShowDialog() = Windows.Forms.DialogResult.OK Then
                ' The execution fields are passed in so the dialog can write the chosen values
                ' back into them.
                frmSet.GetValues(mtEntryExecution.mnEnterTrades, mtEntryExecution.mnExecution, _
                                   mtEntryExecution.mnOptimizeBy, _
                    mtExitExecution.mnExecution, mtExitExecution.mnOptimizeBy, mtReEntryExecution.mnExecution, mtReEntryExecution.mnOptimizeBy)

                ' Checks stop at the first change found: the settings comparison first, then
                ' pending changes in each table copy and the dataset. Example: enabling one stop
                ' leaves the settings equal, but dtStops.GetChanges is not Nothing, so the block
                ' becomes dirty.
                If Not mbDirty Then
                    ' Check whether the INI settings have changed by comparing the old and the new INI settings
                    Me.SaveINISettings(oIni2)
                    mbDirty = (oIni1.CompareTo(oIni2) <> 0)
                End If

                ' Have the stop settings (or other datatable settings) changed? If have then mark the profile as dirty
                If Not mbDirty Then mbDirty = (dtStops.GetChanges IsNot Nothing)
                If Not mbDirty Then mbDirty = (dtParameters.GetChanges IsNot Nothing)
                If Not mbDirty Then mbDirty = (dtEntryParameters.GetChanges IsNot Nothing)
                If Not mbDirty Then mbDirty = (dtReEntryParameters.GetChanges IsNot Nothing)
                If Not mbDirty Then mbDirty = (dsData.GetChanges IsNot Nothing)

                ' The edited copies replace the block's tables, and cached stops are reset so
                ' later runs are not computed from the old stop settings.
                mdtStops = dtStops
                mdtParameters = dtParameters
                mdtEntryParameters = dtEntryParameters
                mdtReEntryParameters = dtReEntryParameters
                mdsData = dsData
                Me.ResetCachedStops()
                ' True only when the dialog closed with OK.
                EditSettingsEx = True
            End If

            frmSet.Dispose()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)

        End Try

    End Function

    Overrides Sub DeleteSettings(ByVal sPath As String)
        Dim oConn As CADOConnection = Nothing
        Dim sNativeInfo As String = String.Empty

        Try
            ' Open a file connection
            oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sPath)
            oConn.Open()

            ' Each DROP runs only when its table exists, so a block that was never saved, or only
            ' partly saved, can be deleted without errors.
            If oConn.TableExists(msUniqueID & "_Stops") Then
                oConn.ExecuteNonQuery("DROP TABLE [" & msUniqueID & "_Stops]")
            End If
            If oConn.TableExists(msUniqueID & "_Parameters") Then
                oConn.ExecuteNonQuery("DROP TABLE [" & msUniqueID & "_Parameters]")
            End If
            If oConn.TableExists(msUniqueID & "_EntryParameters") Then
                oConn.ExecuteNonQuery("DROP TABLE [" & msUniqueID & "_EntryParameters]")
            End If
            If oConn.TableExists(msUniqueID & "_ReEntryParameters") Then
                oConn.ExecuteNonQuery("DROP TABLE [" & msUniqueID & "_ReEntryParameters]")
            End If

            ' Also drops a table named by the bare unique ID when one is present.
            If oConn.TableExists(msUniqueID) Then
                oConn.ExecuteNonQuery("DROP TABLE [" & msUniqueID & "]")
            End If


            oConn.Close()
            oConn.Dispose()
            oConn = Nothing

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)

        Finally
            ' Reached with a live connection only when the Try body failed; closes and disposes
            ' it.
            If oConn IsNot Nothing Then
                If oConn.State <> ConnectionState.Closed Then oConn.Close()
                oConn.Dispose()
            End If
        End Try
    End Sub

#End Region

End Class
