' A strategy block that turns voted entry signals into fulcrum trades. Each signal bar becomes a
' fulcrum point, and price levels for long and short positions come from user VBA expressions
' compiled as scripts. The block waits for price to arm against those levels and then hands each
' triggered entry to a trade-plan template through CBlockTradePlans. Settings live in the block's
' INI section and in a trade-plan table in the strategy database, and serialization carries the
' fulcrum fields plus a CIni snapshot. LoadSettings (or SetBlocks) must run before Analyze and
' Plot, because it sets the template, the fulcrum, the strategy path and the position scripts that
' CalculateFulcrumPosition later runs by name.
Option Strict Off
Option Explicit On

Imports EldeLin
Imports OSGraphs
Imports OSIndi
Imports OSUtility
Imports OSVBA
Imports OSStops
Imports System.Runtime.InteropServices
Imports System.Runtime.Serialization
Imports System.Security.Permissions

<Serializable()> _
Partial Public Class CBlockFulcrum
    Inherits CStrategyBlockBase
    Implements ISerializable

#Region "Private Member Variables"

    'TPO Parameters
    Private msStrategyPath As String
    ''' <summary>
    ''' Set from the strategy file name in LoadSettings; used to name compiled templates and passed
    ''' to the trade-plan block when it loads, compiles and applies plans.
    ''' </summary>
    Private msStrategyDisplayName As String  ' the human readable name of the strategy that this block is part of
    ''' <summary>
    ''' Voting block used only inside Analyze. It runs child signal blocks that have tracks but no
    ''' vote, and it combines several exit-signal children into one voted line.
    ''' </summary>
    Private moVote As CBlockVoting
    ''' <summary>
    ''' Helper that owns all trade-plan work for this block: loading, saving and compiling the
    ''' template, version upgrades, applying a plan to price data, and plotting trades.
    ''' </summary>
    Private moTradePlanBlock As CBlockTradePlans
    ''' <summary>
    ''' Fulcrum engine taken from the host's global manager. It creates fulcrum objects, runs the
    ''' edit dialog, computes levels and arming, and decides order actions.
    ''' </summary>
    Private moFulcrumMgr As EldeLin.IFulcrumManager
    Private moTradePlanMgr As EldeLin.ITradePlanManager
    ''' <summary>
    ''' Trade-plan template applied after a fulcrum arms. It stays Nothing until LoadSettings,
    ''' SetBlocks, EditSettingsEx or deserialization assigns it, and Analyze writes an empty vote
    ''' line while it is Nothing.
    ''' </summary>
    Private moTemplate As EldeLin.ITradePlanTemplate
    ''' <summary>
    ''' Fulcrum settings and working state. It is replaced with a fresh instance by LoadFulcrumData
    ''' and by the deserializing constructor. SaveINISettings and GetObjectData read its properties
    ''' directly, so it must be assigned before either runs. DetermineOrderAction overwrites its
    ''' prices and conditions on every armed bar.
    ''' </summary>
    Private moFulcrum As EldeLin.IFulcrum
    ''' <summary>
    ''' VBA expression text for the long position level. SaveScripts wraps it as "Return
    ''' &lt;expr&gt;", and CalculateFulcrumPosition evaluates it per bar. A blank value means no
    ''' long script is written.
    ''' </summary>
    Private msPositionLong As String
    Private msPositionShort As String
    ''' <summary>
    ''' Restricts which sides may trade. Analyze disables the long side when this is enuShorts and
    ''' the short side when it is enuLongs. It is persisted under TradePlanExecution/EnterTrades.
    ''' </summary>
    Private mnEntryType As EldeLin.ITradePlan.enuEntryType
    ''' <summary>
    ''' Set to True at the start of every Analyze call and exposed through OneOrderOnly.
    ''' </summary>
    Private mbOneOrderOnly As Boolean

    ''' <summary>
    ''' Written to General/StrategyVersion on a full resave. CheckVersion compares the stored value
    ''' against it to decide whether upgrade steps run.
    ''' </summary>
    Private Const VERSION As String = "2013 PR2G"

#End Region

#Region "Serialization Handlers"
    ''' <summary>
    ''' A new block uses the managers the host registered (goTradePlanManager, goFulcrumManager),
    ''' a trade-plan block for its templates, and the voting block for chained child signals.
    ''' LoadSettings reads its template and fulcrum from the strategy.
    ''' </summary>
    Public Sub New()
        ' The managers are shared host globals rather than per-block instances, so every fulcrum
        ' block talks to the same trade-plan and fulcrum engines.
        moTradePlanMgr = goTradePlanManager
        moFulcrumMgr = goFulcrumManager
        moTradePlanBlock = New CBlockTradePlans
        moVote = New CBlockVoting

        ' An empty CIni makes ApplySettings fall back to its defaults for entry type and settings
        ' date. mbDirty is set so that the first SaveSettings stamps a fresh settings date.
        ApplySettings(New CIni)
        mbDirty = True
    End Sub

    ''' <summary>
    ''' Deserializing constructor. The key names it reads must match those GetObjectData writes
    ''' exactly, or GetValue throws for the missing key.
    ''' </summary>
    Protected Sub New(ByVal oData As SerializationInfo, ByVal oContext As StreamingContext)
        ' Runs the parameterless constructor first, so the managers and the trade-plan helper
        ' exist before the template bytes are decoded through them.
        MyClass.New()

        Dim atTradePlan As Byte()
        Dim oIni As CIni

        atTradePlan = DirectCast(oData.GetValue("manTradePlan", GetType(Byte())), Byte())
        ' msStrategyDisplayName has not been set on this path, because the parameterless
        ' constructor leaves it at its default, so the template is decoded with whatever that
        ' field holds.
        moTemplate = moTradePlanBlock.TemplateFromBinary(msUniqueID, moTradePlanMgr, msStrategyDisplayName, atTradePlan)
        ' Starts from a fresh fulcrum and overwrites only the serialized fields. AccountName,
        ' InitialQuantity, TradeCondition, AdjustPosition and RespectSignalDirection keep whatever
        ' InitializeFulcrum gives them, because the CIni read below goes only through
        ' ApplySettings.
        moFulcrum = moFulcrumMgr.InitializeFulcrum
        moFulcrum.TradePlan = DirectCast(oData.GetValue("msTradePlan", GetType(String)), String)
        moFulcrum.ArmedRule = DirectCast(oData.GetValue("mnArmedRule", GetType(IFulcrum.enuFulcrumArmedRule)), IFulcrum.enuFulcrumArmedRule)
        moFulcrum.TradeRule = DirectCast(oData.GetValue("mnTradeRule", GetType(IFulcrum.enuFulcrumTradeRule)), IFulcrum.enuFulcrumTradeRule)
        moFulcrum.PeriodsActive = DirectCast(oData.GetValue("mnPeriodsActive", GetType(Integer)), Integer)
        moFulcrum.AlwaysActive = DirectCast(oData.GetValue("mbAlwaysActive", GetType(Boolean)), Boolean)
        moFulcrum.ReActivateCount = DirectCast(oData.GetValue("mnReactivateCount", GetType(Integer)), Integer)
        moFulcrum.TradingCushionActive = DirectCast(oData.GetValue("mbTradingSCushionActive", GetType(Boolean)), Boolean)
        moFulcrum.TradingCushion = DirectCast(oData.GetValue("mfTradingCushion", GetType(Single)), Single)
        moFulcrum.TradingCushionUnit = DirectCast(oData.GetValue("mnCushionUnit", GetType(IOrder.enuOffsetUnit)), IOrder.enuOffsetUnit)
        moFulcrum.FulcrumCushionActive = DirectCast(oData.GetValue("mbFulcrumCushionActive", GetType(Boolean)), Boolean)
        moFulcrum.FulcrumCushion = DirectCast(oData.GetValue("mfFulcrumCushion", GetType(Single)), Single)
        moFulcrum.FulcrumCushionUnit = DirectCast(oData.GetValue("mnFulcrumCushionUnit", GetType(IOrder.enuOffsetUnit)), IOrder.enuOffsetUnit)
        moFulcrum.ATRPeriods = DirectCast(oData.GetValue("mnATRPeriods", GetType(Integer)), Integer)
        moFulcrum.ArmWithinZone = DirectCast(oData.GetValue("mbArmWithinZone", GetType(Boolean)), Boolean)
        msPositionLong = DirectCast(oData.GetValue("msPositionLong", GetType(String)), String)
        msPositionShort = DirectCast(oData.GetValue("msPositionShort", GetType(String)), String)
        ' The CIni saved by GetObjectData holds the full INI snapshot, but ApplySettings reads
        ' only the entry type and settings date from it.
        oIni = DirectCast(oData.GetValue("oIni", GetType(CIni)), CIni)

        ApplySettings(oIni)
        mbDirty = True
        ' Overrides the settings date that ApplySettings just restored, so a deserialized block
        ' always looks freshly changed.
        mdSettingsDate = Now
    End Sub
    ''' <summary>
    ''' Only callers holding the serialization formatter permission may extract this block's state.
    ''' </summary>
    <SecurityPermission(SecurityAction.Demand, Flags:=SecurityPermissionFlag.SerializationFormatter)> _
    Protected Sub GetObjectData(ByVal oData As SerializationInfo, ByVal oContext As StreamingContext) Implements ISerializable.GetObjectData
        Dim atTradePlan As Byte()
        Dim oIni As New CIni
        ' The template is stored as a byte blob under manTradePlan. The deserializing constructor
        ' turns it back into a template with TemplateFromBinary.
        moTradePlanBlock.TemplateToBinary(moTemplate, atTradePlan)
        oData.AddValue("manTradePlan", atTradePlan, GetType(Byte()))
        oData.AddValue("msTradePlan", moFulcrum.TradePlan, GetType(String))
        oData.AddValue("mnArmedRule", moFulcrum.ArmedRule, GetType(IFulcrum.enuFulcrumArmedRule))
        oData.AddValue("mnTradeRule", moFulcrum.TradeRule, GetType(IFulcrum.enuFulcrumTradeRule))
        oData.AddValue("mnPeriodsActive", moFulcrum.PeriodsActive, GetType(Integer))
        oData.AddValue("mbAlwaysActive", moFulcrum.AlwaysActive, GetType(Boolean))
        oData.AddValue("mnReactivateCount", moFulcrum.ReActivateCount, GetType(Integer))
        oData.AddValue("mbTradingSCushionActive", moFulcrum.TradingCushionActive, GetType(Boolean))
        oData.AddValue("mfTradingCushion", moFulcrum.TradingCushion, GetType(Single))
        oData.AddValue("mnCushionUnit", moFulcrum.TradingCushionUnit, GetType(IOrder.enuOffsetUnit))
        oData.AddValue("mbFulcrumCushionActive", moFulcrum.FulcrumCushionActive, GetType(Boolean))
        oData.AddValue("mfFulcrumCushion", moFulcrum.FulcrumCushion, GetType(Single))
        oData.AddValue("mnFulcrumCushionUnit", moFulcrum.FulcrumCushionUnit, GetType(IOrder.enuOffsetUnit))
        oData.AddValue("mnATRPeriods", moFulcrum.ATRPeriods, GetType(Integer))
        oData.AddValue("mbArmWithinZone", moFulcrum.ArmWithinZone, GetType(Boolean))
        oData.AddValue("msPositionLong", msPositionLong, GetType(String))
        oData.AddValue("msPositionShort", msPositionShort, GetType(String))
        ' A new CIni receives the full Settings, TradePlanExecution and General keys, and the
        ' whole object is stored under "oIni".
        SaveINISettings(oIni)
        oData.AddValue("oIni", oIni, GetType(CIni))
    End Sub
#End Region

#Region "Implemented Parent Class Functions"
    Public Overrides Function Name() As String
        Dim sNativeInfo As String = String.Empty
        ' Every handler in this class uses the same pattern. The When filter runs before the stack
        ' unwinds, so Marshal.GetExceptionPointers still describes the faulting context and
        ' sNativeInfo can be filled. Exceptions the filter accepts are logged and the member
        ' returns its default value; all others propagate to the caller.
        Try
            Name = "Fulcrum"
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Overrides Function Description() As String
        Dim sNativeInfo As String = String.Empty
        Try
            ' Both texts go through TL for translation, with %1 replaced by the trade plan name,
            ' so a plan named "Default" gives the translated form of "Based on: Default".
            Dim sNoPlanTL As String = TL("No Trade Plan")
            Dim sTradePlanTL As String = ""

            ' With no fulcrum or no plan name, the untranslated-plan text is returned instead of
            ' calling TL with Nothing.
            If moFulcrum Is Nothing OrElse moFulcrum.TradePlan Is Nothing Then
                Return sNoPlanTL
            Else
                sTradePlanTL = TL("Based on: %1", moFulcrum.TradePlan)
                Description = sTradePlanTL
            End If
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Overrides Function LongDescription() As String
        Dim sNativeInfo As String = String.Empty
        Try
            LongDescription = "Evaluates signals and executes fulcrums."
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function


#Region "Timeframe and Track Information"

    ' Returns the symbol of the underlying security you wish to collect data from.  
    ' Leave this blank if you are not interested in tracks because the track data will come from somewhere else.
    Public Overrides ReadOnly Property Symbol() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' No symbol is given, so the host collects no track data for this block; its
                ' prices come from the data passed to Analyze.
                Return ""
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property Timeframe() As Integer
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' 0 = this strategy block just executes and doesn't sample data from a symbol/database combination.
                Timeframe = 0
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property AcceptsMultipleConnections() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' Only a single upstream block may feed this one. Analyze reads its entry signals
                ' from that connection's voted line or from its first child.
                AcceptsMultipleConnections = False
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property HasTracks() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' No track data is produced; only the vote line and orders that Analyze writes are
                ' exposed.
                HasTracks = False
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property
#End Region

#Region "Function Override Properties"
    Public Overrides ReadOnly Property HasVote() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' The host reads this block's vote line, which Analyze writes through
                ' SetVoteLineRange.
                HasVote = True
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property


    Public Overrides ReadOnly Property HasFilters() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                HasFilters = False
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property


#End Region

#Region "Property Gets"
    Public Overrides ReadOnly Property AllowedAsLastBlock() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' The block may end a strategy chain, because its vote line and orders are
                ' complete results.
                AllowedAsLastBlock = True
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

#End Region

#Region "Settings Load/Save"

    Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String)
        Dim sNativeInfo As String = String.Empty
        Try
            ' Passing Nothing for both database handles takes the path-based branch, where
            ' sStrategyPath is the file to open.
            LoadSettings(sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, Nothing, Nothing)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String, ByVal oDB As DAO.Database, ByVal oADOConn As OleDb.OleDbConnection)
        Dim sNativeInfo As String = String.Empty
        Dim oADO As CADOConnection = Nothing
        Try
            Dim oIni As CIni
            Dim sScriptNamePrefix As String

            ' Both handles must be present to use the open database's file name; if either is
            ' missing, the passed path is used. Or evaluates both sides, which is harmless for two
            ' Is Nothing tests.
            If oDB Is Nothing Or oADOConn Is Nothing Then
                msStrategyPath = sStrategyPath
            Else
                msStrategyPath = oDB.Name
            End If

            ' For a strategy file "Strategies\Trend.ots" this yields "Trend". The same name
            ' prefixes script names, so Analyze and Plot must derive it the same way.
            msStrategyDisplayName = System.IO.Path.GetFileNameWithoutExtension(msStrategyPath)

            goProcess.ProcessMajor = TL("Loading: %1: %2", msStrategyDisplayName, msUniqueID)
            ' The INI reader is scoped to this block's unique ID, so keys such as
            ' Settings/PeriodsActive belong to this block only.
            oIni = New CIni(msStrategyPath, msUniqueID, sStrategyPassWord, oDB)

            If oADOConn Is Nothing Then
                ' Without a supplied connection, a private Jet OLE DB connection to the strategy
                ' file is built using the strategy password. The Finally block disposes it on
                ' every path.
                oADO = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msStrategyPath, sStrategyPassWord)
            Else
                oADO = New CADOConnection(oADOConn)
            End If
            ' A State of 0 means closed, so a passed-in connection that is already open is reused
            ' as it is.
            If oADO.State = 0 Then oADO.Open()

            ' Version upgrades run against the INI and tables before the template is read, so
            ' LoadTemplateData always sees the current table layout.
            CheckVersion(oIni, oADO)

            moTemplate = moTradePlanBlock.LoadTemplateData(moTradePlanMgr, msStrategyDisplayName, msUniqueID, oADO)
            moTradePlanBlock.TemplateValid(moTemplate)

            ' Replaces moFulcrum with a new instance filled from the INI. Any fulcrum state held
            ' before this load is discarded.
            LoadFulcrumData(oIni)

            Dim sName As String = System.IO.Path.GetFileNameWithoutExtension(msStrategyPath)
            ' The prefix is "<strategy>_<uniqueID>_" passed through ScriptNameFix. The block's old
            ' scripts are deleted first, so renamed or blanked position expressions do not leave
            ' stale scripts behind.
            sScriptNamePrefix = OSVBA.CIDE.ScriptNameFix(sName & "_" & msUniqueID & "_")
            CStrategyManager.DeleteScriptsOfThisBlock(sName, sScriptNamePrefix, Nothing)

            '---------------- Apply Settings ----------------
            ApplySettings(oIni)

            'Save scripts
            SaveScripts(sScriptNamePrefix)

            'Set settings date to now if it is still the default and resave
            If mdSettingsDate = #1/1/1970# Then
                ' The settings date is still the default value ApplySettings falls back to when
                ' none is stored, so it is stamped with the current time and written back once.
                mdSettingsDate = Now
                oIni.SaveData("General", "SettingsDate", mdSettingsDate)
            End If

            ' Refreshes the trade-plan manager's script collections after the position scripts
            ' were recompiled.
            moTradePlanMgr.UpdateSDKCollections()

            ' On success the connection is closed, disposed and set to Nothing, so the Finally
            ' block disposes it only when an exception skipped these lines.
            oIni.Dispose()
            oADO.Close()
            oADO.Dispose()
            oADO = Nothing


            ' A completed load leaves the block clean; a failed load skips this and leaves mbDirty
            ' unchanged.
            mbDirty = False
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally
            If oADO IsNot Nothing Then oADO.Dispose()
        End Try
    End Sub

    Private Sub ApplySettings(ByVal oIni As CIni)
        ' Only the entry type and the settings date are read here; all fulcrum fields come from
        ' LoadFulcrumData. The default entry type value 3 is cast straight to the enum.
        mnEntryType = DirectCast(oIni.LoadData("TradePlanExecution", "EnterTrades", 3), ITradePlan.enuEntryType)
        mdSettingsDate = oIni.LoadData("General", "SettingsDate", #1/1/1970#)

    End Sub

    Public Overrides Sub SaveSettings(ByVal sPath As String, ByVal bReSave As Boolean)
        Dim sNativeInfo As String = String.Empty
        Try
            Dim oADOConn As CADOConnection
            Dim oIni As CIni

            ' Unlike LoadSettings, this connection carries no password and ignores any connection
            ' supplied by the host.
            oADOConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sPath)
            oIni = New CIni(sPath, msUniqueID)

            goProcess.ProcessMajor = TL("Saving: %1: %2", System.IO.Path.GetFileNameWithoutExtension(sPath), msUniqueID)

            ' The settings date advances only when something changed since the last load or save,
            ' so a plain re-save keeps the old stamp.
            If mbDirty Then mdSettingsDate = Now

            ' A resave is used after DeleteSettings has dropped the tables. The trade-plan table
            ' is recreated before the template rows are written, and the current VERSION is
            ' stamped so the next load skips the upgrade steps.
            If bReSave Then
                oADOConn.Open()
                moTradePlanBlock.CreateTradePlanTable(msUniqueID, oADOConn)
                moTradePlanBlock.SaveTemplateData(oADOConn, moTemplate, msUniqueID)
                oADOConn.Close()

                SaveINISettings(oIni)
                oIni.SaveData("General", "StrategyVersion", VERSION)

            Else
                ' A normal save assumes the table already exists. It writes the template and INI
                ' keys, then re-reads entry type and date through ApplySettings so the fields
                ' match what was stored.
                oADOConn.Open()
                moTradePlanBlock.SaveTemplateData(oADOConn, moTemplate, msUniqueID)
                oADOConn.Close()

                SaveINISettings(oIni)
                ApplySettings(oIni)
            End If

            oIni.Dispose()

            ' The block becomes clean only when the whole save succeeds, because an exception
            ' jumps past this line to the handler.
            mbDirty = False
            oADOConn.Dispose()
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Function EditSettings(ByVal sProfileName As String, ByVal sStrategyPath As String, ByVal delAddBlock As DelegateAddStrategyMakerBlock) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            ' Forwards with Nothing for both delegates, so no strategy-finder parameter callback
            ' is passed to the fulcrum editor.
            Return EditSettingsEx(sProfileName, sStrategyPath, Nothing, Nothing)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Overrides Function EditSettingsEx(ByVal sProfileName As String, ByVal sPath As String, ByVal delAddParam As DelegateAddStrategyFinderParameter, ByVal delAddBlock As DelegateAddStrategyMakerBlock) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Dim oIniInitial As CIni
            Dim oIni As CIni
            Dim bRet As Boolean
            Dim oBaseTemplate As ITradePlanTemplate
            Dim oInitialTemplate As ITradePlanTemplate
            Dim eInitialEntryType As ITradePlan.enuEntryType
            Dim sMessage As String
            Dim delFulcrumInfo As DelegateAddStrategyFinderParameter

            oIniInitial = New CIni
            oIni = New CIni

            ' Unauthorized users get a message and False, and no settings are touched.
            If Not goSecurity.AuthorizedFulcrumBlock() Then
                MsgBox(TL("You're not authorized to use the Fulcrum block."), MsgBoxStyle.Exclamation, TL("Not Authorized"))
                Return False
            End If

            mdelAddParam = delAddParam
            ' Snapshots every INI key before editing. This lets the comparison after the dialog
            ' detect any change to the fulcrum, positions or entry type.
            SaveINISettings(oIniInitial)
            If Not moTemplate Is Nothing Then
                ' The long and short plans are reset first. oInitialTemplate is kept untouched for
                ' comparison, while oBaseTemplate is the copy the editor may change.
                moTradePlanBlock.ResetPlan(moTemplate.LongPlan, moTemplate.LongPlan)
                moTradePlanBlock.ResetPlan(moTemplate.ShortPlan, moTemplate.ShortPlan)
                oInitialTemplate = moTradePlanMgr.CloneTemplate(moTemplate)
                oBaseTemplate = moTradePlanMgr.CloneTemplate(moTemplate)
            Else
                oInitialTemplate = Nothing
                ' Without a template, the editor starts from the manager's default template and
                ' there is nothing to compare against.
                oBaseTemplate = moTradePlanMgr.TradePlanTemplate(moTradePlanMgr.DefaultTemplate)
            End If

            eInitialEntryType = mnEntryType
            ' The finder callback is created only when the host supplied one; otherwise
            ' delFulcrumInfo stays Nothing and the editor receives Nothing.
            If Not mdelAddParam Is Nothing Then
                delFulcrumInfo = New DelegateAddStrategyFinderParameter(AddressOf MyBase.AddStrategyFinderParameters)
            End If

            ' The checks below detect edits only through moFulcrum, msPositionLong,
            ' msPositionShort, mnEntryType and oBaseTemplate, so any change the editor makes has
            ' to land in those for the block to count as changed.
            If moFulcrumMgr.EditStrategyFulcrum(moFulcrum, oBaseTemplate, mnEntryType, msPositionLong, msPositionShort, msStrategyPath, msUniqueID, delFulcrumInfo, BlockReadOnly) Then
                'result for block
                SaveINISettings(oIni)

                ' CompareTo returns 0 for identical INI content. Any difference in a Settings,
                ' EnterTrades or date key makes bRet True.
                bRet = Not oIniInitial.CompareTo(oIni) = 0

                If Not bRet Then
                    If Not oInitialTemplate Is Nothing Then
                        ' When the INI is unchanged, the edited template is compared with the
                        ' untouched clone taken before the dialog.
                        bRet = Not oInitialTemplate.CompareTo(oBaseTemplate) = 0
                    Else
                        ' With no previous template, any non-Nothing base template counts as a
                        ' change. The first edit of a new block therefore always reports True once
                        ' the dialog is accepted.
                        bRet = Not (oBaseTemplate Is Nothing)
                    End If
                End If

                If Not bRet Then
                    ' The entry type is checked on its own as a final test, so a change to it
                    ' alone still marks the block changed.
                    bRet = mnEntryType.CompareTo(eInitialEntryType) <> 0
                End If

                If bRet Then
                    ' The edited template is cloned again, so later edits to oBaseTemplate cannot
                    ' reach the stored template. A compile failure only shows a message; the
                    ' scripts are still rebuilt.
                    moTemplate = moTradePlanMgr.CloneTemplate(oBaseTemplate)
                    If Not moTradePlanBlock.CompileTemplate(msStrategyDisplayName, msUniqueID, moTemplate, sMessage) Then
                        MsgBox(TL("A compiler error was encountered with your VBA Script: '%1'", sMessage), MsgBoxStyle.Information, TL("VBA Compiler Error"))
                    End If

                    'Save scripts
                    Dim strategyName As String = System.IO.Path.GetFileNameWithoutExtension(msStrategyPath)
                    Dim scriptPrefix As String = OSVBA.CIDE.ScriptNameFix(strategyName & "_" & msUniqueID & "_")
                    ' Uses the same prefix rule as LoadSettings, so the rebuilt scripts replace
                    ' this block's old ones under identical names.
                    CStrategyManager.DeleteScriptsOfThisBlock(strategyName, scriptPrefix, Nothing)
                    SaveScripts(scriptPrefix)
                End If
            End If

            ' Dirty is sticky: a cancelled or unchanged edit never clears an earlier pending
            ' change.
            mbDirty = mbDirty Or bRet
            Return bRet
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Overrides Sub DeleteSettings(ByVal sPath As String)
        Dim sNativeInfo As String = String.Empty
        Dim oADOConn As CADOConnection = Nothing
        Try

            oADOConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sPath)
            oADOConn.Open()
            ' Drops the block's two tables, <id>_TradePlans and <id>_Data, when they exist. Any
            ' "]" in the ID is doubled for bracket quoting, so an ID of "A]B" becomes
            ' [A]]B_TradePlans].
            If oADOConn.TableExists(msUniqueID & "_TradePlans") Then
                oADOConn.ExecuteNonQuery("DROP TABLE [" & Replace(msUniqueID, "]", "]]") & "_TradePlans]")
            End If
            If oADOConn.TableExists(msUniqueID & "_Data") Then
                oADOConn.ExecuteNonQuery("DROP TABLE [" & Replace(msUniqueID, "]", "]]") & "_Data]")
            End If
            oADOConn.Close()
            oADOConn.Dispose()
            oADOConn = Nothing
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally
            ' Disposes the connection only when an exception left it set; the success path has
            ' already disposed it and set it to Nothing.
            If oADOConn IsNot Nothing Then oADOConn.Dispose()
        End Try
    End Sub


#End Region
    '---------------- Set Timeframes ------------------------------
    Public Overrides Sub SetTimeFrames(ByVal nNumPCs As Short, ByRef anPeriodicity() As enuPeriodicity, ByRef anCompression() As Short)
        Dim sNativeInfo As String = String.Empty
        Try
            Dim oPeriodicity As CPeriod
            Dim nTF As Integer

            ' The list is keyed by CPeriod using a CPeriod instance as the comparer, so each
            ' periodicity/compression pair appears once. SortedList.Add throws on a duplicate
            ' pair.
            mcolTimeframes = New SortedList(New CPeriod, nNumPCs)
            For nTF = 0 To nNumPCs - 1
                ' GetValue returns Object; Option Strict Off lets these values convert implicitly
                ' to the CPeriod constructor's parameter types.
                oPeriodicity = New CPeriod(anPeriodicity.GetValue(nTF), anCompression.GetValue(nTF))
                mcolTimeframes.Add(oPeriodicity, oPeriodicity)
            Next nTF
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

#Region "Dynamic Parameter Handling"

    Public Overrides Sub GetParameterList(ByVal colList As SortedList)
        Dim sNativeInfo As String = String.Empty
        Try
            ' These names are exactly the keys SetParameters looks for, so a name changed in one
            ' place must change in the other. Rules, counts and units are declared as Long, and
            ' cushion sizes as Single.
            colList.Add("ArmRule", enuFieldType.enuFieldTypeLong)
            colList.Add("TradeRule", enuFieldType.enuFieldTypeLong)
            colList.Add("Indefinite", enuFieldType.enuFieldTypeBoolean)
            colList.Add("ActiveFor", enuFieldType.enuFieldTypeLong)
            colList.Add("ReactivateCount", enuFieldType.enuFieldTypeLong)
            colList.Add("AdjustPosition", enuFieldType.enuFieldTypeBoolean)
            colList.Add("UseTradeCushion", enuFieldType.enuFieldTypeBoolean)
            colList.Add("TradeCushion", enuFieldType.enuFieldTypeSingle)
            colList.Add("TradeCushionUnit", enuFieldType.enuFieldTypeLong)
            colList.Add("UseFulcrumZone", enuFieldType.enuFieldTypeBoolean)
            colList.Add("FulcrumZone", enuFieldType.enuFieldTypeSingle)
            colList.Add("FulcrumZoneUnit", enuFieldType.enuFieldTypeLong)
            colList.Add("ATRPeriods", enuFieldType.enuFieldTypeLong)
            colList.Add("ArmWhenInZone", enuFieldType.enuFieldTypeBoolean)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Sub SetParameters(ByVal colList As SortedList, ByVal bResetTraining As Boolean)
        Dim sNativeInfo As String = String.Empty
        Try
            ' Without a loaded fulcrum there is nowhere to store parameters, so the call does
            ' nothing.
            If moFulcrum Is Nothing Then
                Exit Sub
            End If

            ' Only keys present in the list are applied; any parameter the caller leaves out keeps
            ' its current value on the fulcrum.
            If colList.Contains("ArmRule") Then
                moFulcrum.ArmedRule = CType(colList.Item("ArmRule"), IFulcrum.enuFulcrumArmedRule)
            End If

            If colList.Contains("TradeRule") Then
                moFulcrum.TradeRule = CType(colList.Item("TradeRule"), IFulcrum.enuFulcrumTradeRule)
            End If

            If colList.Contains("Indefinite") Then
                moFulcrum.AlwaysActive = CBool(colList.Item("Indefinite"))
            End If
            If colList.Contains("ActiveFor") Then
                moFulcrum.PeriodsActive = CInt(colList.Item("ActiveFor"))
            End If
            If colList.Contains("ReactivateCount") Then
                moFulcrum.ReActivateCount = CInt(colList.Item("ReactivateCount"))
            End If

            If colList.Contains("AdjustPosition") Then
                moFulcrum.AdjustPosition = CBool(colList.Item("AdjustPosition"))
            End If

            If colList.Contains("UseTradeCushion") Then
                moFulcrum.TradingCushionActive = CBool(colList.Item("UseTradeCushion"))
            End If
            If colList.Contains("TradeCushion") Then
                moFulcrum.TradingCushion = CSng(colList.Item("TradeCushion"))
            End If
            If colList.Contains("TradeCushionUnit") Then
                moFulcrum.TradingCushionUnit = CType(colList.Item("TradeCushionUnit"), IOrder.enuOffsetUnit)
            End If

            If colList.Contains("UseFulcrumZone") Then
                moFulcrum.FulcrumCushionActive = CBool(colList.Item("UseFulcrumZone"))
            End If
            If colList.Contains("FulcrumZone") Then
                moFulcrum.FulcrumCushion = CSng(colList.Item("FulcrumZone"))
            End If
            If colList.Contains("FulcrumZoneUnit") Then
                moFulcrum.FulcrumCushionUnit = CType(colList.Item("FulcrumZoneUnit"), IOrder.enuOffsetUnit)
            End If
            If colList.Contains("ATRPeriods") Then
                moFulcrum.ATRPeriods = CInt(colList.Item("ATRPeriods"))
            End If
            If colList.Contains("ArmWhenInZone") Then
                moFulcrum.ArmWithinZone = CBool(colList.Item("ArmWhenInZone"))
            End If

            ' Marks the settings as changed in time, so the new values show up as a newer settings
            ' date.
            mdSettingsDate = Now
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub
    Public Overrides Sub SetBlocks(ByVal sBaseStrategy As String, ByVal asBaseUniqueID() As String, ByVal asStrategy() As String, ByVal asUniqueID() As String, ByVal nIndex As Integer, ByVal bSaveSettings As Boolean)
        Dim sNativeInfo As String = String.Empty
        ' The block's own ID is saved here, because msUniqueID is borrowed below and must be
        ' restored on every exit path.
        Dim sBaseUniqueID As String = msUniqueID
        Try
            Dim sStrategy As String
            Dim sBlockUniqueID As String
            Dim sSettingsPath As String
            Dim oDB As CADOConnection
            Dim sScriptNamePrefix As String

            ' With no list of source strategies, the source block is another block of the base
            ' strategy, chosen by asBaseUniqueID(nIndex). Otherwise the strategy and ID at nIndex
            ' in the parallel source arrays are used.
            If asStrategy Is Nothing Then
                sStrategy = sBaseStrategy
                sBlockUniqueID = asBaseUniqueID(nIndex)
            Else
                sStrategy = asStrategy(nIndex)
                sBlockUniqueID = asUniqueID(nIndex)
            End If

            ' Source settings are read from "<UserAppPath>\Strategies\<name>.ots", with an empty
            ' password.
            sSettingsPath = UserAppPath & "\Strategies\" & sStrategy & ".ots"
            oDB = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sSettingsPath, "")
            ' msUniqueID is swapped to the source block's ID while its template and INI rows are
            ' read, and it is restored before saving.
            msUniqueID = sBlockUniqueID

            oDB.Open()
            ' The template is loaded with the source strategy name and ID, so it comes from the
            ' source block's table.
            moTemplate = moTradePlanBlock.LoadTemplateData(moTradePlanMgr, sStrategy, msUniqueID, oDB)
            oDB.Close()
            oDB.Dispose()
            Dim oIni As New CIni(sSettingsPath, msUniqueID, "", Nothing)
            LoadFulcrumData(oIni)
            ' Scripts are named after the base strategy and the base ID at nIndex, not the source
            ' ID, so the copied position expressions compile under the receiving block's names.
            ' SaveScripts still compiles into the project named by msStrategyPath.
            sScriptNamePrefix = OSVBA.CIDE.ScriptNameFix(sBaseStrategy & "_" & asBaseUniqueID(nIndex) & "_")
            CStrategyManager.DeleteScriptsOfThisBlock(sBaseStrategy, sScriptNamePrefix, Nothing)
            ApplySettings(oIni)

            'Save scripts
            SaveScripts(sScriptNamePrefix)

            ApplySettings(oIni)
            oIni.Dispose()

            ' Restored before saving, so SaveSettings writes the copied values under this block's
            ' own ID.
            msUniqueID = sBaseUniqueID

            ' When requested, the base strategy's tables for this block are dropped and fully
            ' re-created with the copied template and INI values.
            If bSaveSettings Then
                sSettingsPath = UserAppPath & "\Strategies\" & sBaseStrategy & ".ots"
                DeleteSettings(sSettingsPath)
                SaveSettings(sSettingsPath, True)
            End If
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally
            ' Runs even when loading failed midway, so the block never keeps the source block's
            ' ID.
            msUniqueID = sBaseUniqueID
        End Try
    End Sub

#End Region

#Region "Analyzing"

    Public Overrides Sub Analyze(ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal bOptimize As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As INSSymbol, ByVal oResult As CVotingResultBase, ByRef oSignals As CVotingSignalsBase, ByRef anScoreLong() As Short, ByRef anScoreShort() As Short)
        Dim sNativeInfo As String = String.Empty
        Dim oPeriodicity As CPeriod
        Dim oCollectedSignals As CVotingSignalsBase
        Dim oOTDP As COTDPBase
        Dim aoFulcrums() As COrderStrategy
        Dim aoOrders() As COrderStrategy
        Dim anExitSig() As Integer
        Dim anEntrySig() As Integer
        Dim anSig() As Integer
        Dim nNumSig As Integer
        Dim anChartedEntrySig() As Integer
        Dim nNumChartedSig As Integer
        Dim anLongScore() As Short
        Dim anShortScore() As Short
        Dim anExitScore() As Short
        Dim nSig As Integer
        Dim nOrderSig As Integer
        Dim lStartTime As Long
        Dim nAction As EldeLin.IOrder.enuOrderAction
        Dim bLongFulcrumArmed As Boolean
        Dim bShortFulcrumArmed As Boolean
        Dim bArmed As Boolean
        Dim bLongPosition As Boolean
        Dim bShortPosition As Boolean
        Dim anPositionLong() As Single
        Dim anPositionShort() As Single
        Dim sSymbol As String
        Dim nFulcrum As Integer
        Dim nEndFulcrum As Integer
        Dim nRec As Integer
        Dim nOrder As Integer
        Dim nOrders As Integer
        Dim nEntryScore As Short
        Dim nExitScore As Short
        Dim fArmedPriceLong As Single
        Dim fArmedPriceShort As Single
        Dim nFulcrumRecord As Integer
        Dim bLongActive As Boolean, bShortActive As Boolean

        Try
            ' The requested bar size is wrapped once and reused for every signal read and write
            ' below.
            oPeriodicity = New CPeriod(nPeriodicity, nCompression)
            oOTDP = DirectCast(oDP, COTDPBase)
            mbOneOrderOnly = True

            '---------------- Get Signals To Trade With ------------------------------
            lStartTime = Microsoft.VisualBasic.Now.Ticks

            ' With several child signals, the first child supplies the entry signals and scores;
            ' otherwise the connected signals themselves do. The call fills anChartedEntrySig,
            ' anLongScore and anShortScore across every record and returns how many were filled.
            If oSignals.NumChildSignals > 1 Then
                nNumChartedSig = oSignals.ChildSignals(0).VotedSignalsRange(oPeriodicity.Periodicity, oPeriodicity.Compression, 0, oDP.NumRec, anChartedEntrySig, Nothing, anLongScore, anShortScore)
            Else
                nNumChartedSig = oSignals.VotedSignalsRange(oPeriodicity.Periodicity, oPeriodicity.Compression, 0, oDP.NumRec, anChartedEntrySig, Nothing, anLongScore, anShortScore)
            End If
            ' Any missing input writes an empty vote line (count 0) and stops. This covers no
            ' data, nothing requested, no template, no entry signals, or no authorization.
            If oDP.NumRec <= 0 OrElse nNumRec <= 0 OrElse moTemplate Is Nothing OrElse nNumChartedSig <= 0 OrElse Not goSecurity.AuthorizedFulcrumBlock() Then
                oSignals.SetVoteLine(oPeriodicity.Periodicity, oPeriodicity.Compression, oDP.NumRec, 0, Nothing, Nothing, Nothing, Nothing, Nothing)
                Exit Sub
            End If

            ' Option-based templates need option data on the data provider, so it is loaded once
            ' when missing.
            If moTemplate.Target = ITradePlanTemplate.enuTemplateTarget.enuOptions AndAlso oDP.OptionData Is Nothing Then
                oDP.OptionData = goGlobals.goOptionsTelvoDexager.LoadOptionable(oDP.Symbol, oDP.Country, oDP.Exchange, enuSymbolType.enuSymbolTypeOption)
            End If
            ' Even after trying to load it, data without option support cannot carry an options
            ' template.
            If moTemplate.Target = ITradePlanTemplate.enuTemplateTarget.enuOptions AndAlso Not oDP.SupportsOptions Then
                'no option data for template tied to options. Can't do anything.
                oSignals.SetVoteLine(oPeriodicity.Periodicity, oPeriodicity.Compression, oDP.NumRec, 0, Nothing, Nothing, Nothing, Nothing, Nothing)
                Exit Sub
            End If


            '---------------- Create Signal Info Objects ------------------------------
            oCollectedSignals = New CVotingSignals("", False, False, False, 0)
            ' Children from index 1 onward are exit sources, because child 0 already gave the
            ' entries. Voting children are taken as they are, while children with only tracks are
            ' analyzed first so they have signals to contribute. Children with neither are
            ' skipped.
            For nSig = 1 To oSignals.NumChildSignals - 1
                If oSignals.ChildSignals(nSig).HasVote Then
                    oCollectedSignals.NumChildSignals += 1
                    oCollectedSignals.ChildSignals(oCollectedSignals.NumChildSignals - 1) = oSignals.ChildSignals(nSig)
                ElseIf oSignals.ChildSignals(nSig).HasTracks Then
                    moVote.Analyze(oDP, oPeriodicity.Periodicity, oPeriodicity.Compression, nStartRec, nNumRec, bOptimize, tSettings, oSymbol, oResult, oSignals.ChildSignals(nSig), Nothing, Nothing)
                    oCollectedSignals.NumChildSignals += 1
                    oCollectedSignals.ChildSignals(oCollectedSignals.NumChildSignals - 1) = oSignals.ChildSignals(nSig)
                End If
            Next nSig

            ' Several exit sources are voted into one line before reading it; a single source is
            ' read directly. anExitScore receives both long and short exit scores because only the
            ' signals matter here.
            If oCollectedSignals.NumChildSignals > 0 Then
                If oCollectedSignals.NumChildSignals > 1 Then
                    moVote.Analyze(oDP, oPeriodicity.Periodicity, oPeriodicity.Compression, nStartRec, nNumRec, bOptimize, tSettings, oSymbol, oResult, oCollectedSignals, Nothing, Nothing)
                    nNumSig = oCollectedSignals.VotedSignalsRange(oPeriodicity.Periodicity, oPeriodicity.Compression, 0, oDP.NumRec, anExitSig, Nothing, anExitScore, anExitScore)
                Else
                    nNumSig = oCollectedSignals.ChildSignals(0).VotedSignalsRange(oPeriodicity.Periodicity, oPeriodicity.Compression, 0, oDP.NumRec, anExitSig, Nothing, anExitScore, anExitScore)
                End If
            End If
            ' Without any exit signals, ApplyPlan receives Nothing, so trades close only through
            ' the template's own exits.
            If nNumSig = 0 Then anExitSig = Nothing

            ' Entry signals are copied into their own array, while anSig starts as all zeros and
            ' collects only the orders this block generates.
            ReDim anEntrySig(nNumChartedSig - 1)
            anChartedEntrySig.CopyTo(anEntrySig, 0)

            ReDim anSig(nNumChartedSig - 1)


            ' ApplyPlan and Plot in the trade-plan block work from BaseTemplate, so it must point
            ' at the current template before any plan is applied.
            moTradePlanBlock.BaseTemplate = moTemplate

            sSymbol = System.IO.Path.GetFileNameWithoutExtension(msStrategyPath)
            ' Runs the compiled position scripts over all records. If neither the long nor the
            ' short script produced data, the method returns without writing a vote line.
            If Not moTradePlanBlock.CalculateFulcrumPosition(sSymbol, msUniqueID, oDP, anPositionLong, anPositionShort, bLongPosition, bShortPosition) Then Exit Sub

            '---------------- Process Signals ------------------------------
            nFulcrum = 1
            ' Each record that carries an entry signal is a candidate fulcrum. The index can jump
            ' forward past finished trades, and record 0 is never a fulcrum.
            While nFulcrum <= nNumChartedSig - 1
                nSig = anEntrySig(nFulcrum)
                ' Only records with bit 1 or bit 2 set in the entry signal are considered.
                If (nSig And 1) <> 0 OrElse (nSig And 2) <> 0 Then    'Only enter trade if signal is valid
                    ' A record is used when no order has been placed on it yet, or when it carries
                    ' any of the bits in mask 14336.
                    If anSig(nFulcrum) = 0 OrElse (anSig(nFulcrum) And 14336) <> 0 Then    'only if we are not already in a trade
                        'set up a few things that are standard prior to the trade
                        nEntryScore = anLongScore(nFulcrum)
                        nExitScore = anShortScore(nFulcrum)
                        nOrder = 0

                        ' The position levels at the fulcrum bar become the prices the fulcrum
                        ' arms against. A side without script data keeps its previous value.
                        If bLongPosition Then
                            fArmedPriceLong = anPositionLong(nFulcrum)
                        End If
                        If bShortPosition Then
                            fArmedPriceShort = anPositionShort(nFulcrum)
                        End If

                        bArmed = False
                        bLongFulcrumArmed = False
                        bShortFulcrumArmed = False
                        ' The search window ends PeriodsActive bars after the fulcrum, or at the
                        ' last record when AlwaysActive is set, and is then clamped. Example:
                        ' fulcrum 10 and PeriodsActive 5 give 14; with 12 records the end is
                        ' min(11, 14) = 11.
                        nEndFulcrum = CInt(IIf(moFulcrum.AlwaysActive, nNumChartedSig - 1, nFulcrum + moFulcrum.PeriodsActive - 1))
                        nEndFulcrum = Math.Min(nNumChartedSig - 1, nEndFulcrum)

                        ' A side is active only when its position script produced data and the
                        ' entry type allows it. With RespectSignalDirection on, a signal of
                        ' exactly 2 turns off long and exactly 1 turns off short, while a signal
                        ' of 3 keeps both sides active.
                        bLongActive = (bLongPosition AndAlso mnEntryType <> ITradePlan.enuEntryType.enuShorts AndAlso CBool(IIf(moFulcrum.RespectSignalDirection, nSig <> 2, True)))
                        bShortActive = (bShortPosition AndAlso mnEntryType <> ITradePlan.enuEntryType.enuLongs AndAlso CBool(IIf(moFulcrum.RespectSignalDirection, nSig <> 1, True)))

                        '---------------- Create all the orders ------------------------------
                        PrepareNextFulcrum(nFulcrum, nEndFulcrum, nSig, nOrders, aoOrders)
                        'resets the fulcrum price objects based on the analysis of this new fulcrumer point
                        DetermineDirection(bLongActive, bShortActive, aoOrders(nOrders))

                        ' Scans the window bar by bar. nRec can also jump inside the loop to
                        ' continue after a trade's exit.
                        For nRec = nFulcrum To nEndFulcrum                                          ' go through all periods until next signal
                            't is always fulcrum point --- until such time as we are armed and initiate
                            If Not bArmed Then
                                ' Until the fulcrum arms, its levels are recomputed from the
                                ' fulcrum record (not the current bar) using the current armed
                                ' prices.
                                moFulcrumMgr.EstablishFulcrumLevels(oDP, nFulcrum, fArmedPriceLong, fArmedPriceShort, moFulcrum)
                            End If

                            'determine if we are armed and start the trade process....
                            If bLongActive Then
                                Dim curPrice As Single
                                ' With the closes-through rule, the long side tests the bar's
                                ' close; otherwise it tests the high. Once true, the flag stays
                                ' armed. It is also armed right away when the fulcrum cushion is
                                ' off.
                                If (moFulcrum.ArmedRule = IFulcrum.enuFulcrumArmedRule.enuBarClosesThruLevel) Then
                                    curPrice = oDP.Close(nRec)
                                Else
                                    curPrice = oDP.High(nRec)
                                End If
                                bLongFulcrumArmed = (bLongFulcrumArmed OrElse (Not moFulcrum.FulcrumCushionActive) OrElse moFulcrumMgr.Armed(moFulcrum, curPrice, moFulcrum.FulcrumLowerCushionLevel, moFulcrum.FulcrumUpperCushionLevel, True))
                            End If

                            If bShortActive Then
                                Dim curPrice As Single
                                ' The short side mirrors the long test but uses the low, and
                                ' passes False to Armed to select the short direction.
                                If (moFulcrum.ArmedRule = IFulcrum.enuFulcrumArmedRule.enuBarClosesThruLevel) Then
                                    curPrice = oDP.Close(nRec)
                                Else
                                    curPrice = oDP.Low(nRec)
                                End If
                                bShortFulcrumArmed = (bShortFulcrumArmed OrElse (Not moFulcrum.FulcrumCushionActive) OrElse moFulcrumMgr.Armed(moFulcrum, curPrice, moFulcrum.FulcrumLowerCushionLevel, moFulcrum.FulcrumUpperCushionLevel, False))
                            End If

                            bArmed = bArmed OrElse bLongFulcrumArmed OrElse bShortFulcrumArmed
                            If bArmed Then ' if armed, then see if we are good to go
                                ' Asks the fulcrum engine whether an armed side trades on this
                                ' bar. Only a buy or sell-short result creates an order.
                                nAction = DetermineOrderAction(bLongFulcrumArmed, bShortFulcrumArmed, nFulcrum, nRec, oDP, fArmedPriceLong, fArmedPriceShort)

                                If nAction = IOrder.enuOrderAction.enuBuy Or nAction = IOrder.enuOrderAction.enuSellShort Then
                                    ' The entry bit goes onto the trade bar, not the fulcrum bar,
                                    ' and that bar takes the fulcrum bar's scores, so the vote
                                    ' line shows where the trade actually entered.
                                    nOrderSig = CInt(IIf(nAction = IOrder.enuOrderAction.enuBuy, modSignals.SIG_LONG, modSignals.SIG_SHORT))
                                    anSig(nRec) = anSig(nRec) Or nOrderSig
                                    anLongScore(nRec) = nEntryScore
                                    anShortScore(nRec) = nExitScore
                                    oOTDP = DirectCast(oDP, COTDPBase)
                                    ' Applies the template from this bar to the end of the
                                    ' requested range. The trades it produces come back in
                                    ' aoFulcrums, with the first one describing this entry.
                                    moTradePlanBlock.ApplyPlan(oDP, oOTDP, oOTDP.ArrTBO, oDP.ArrClose, oOTDP.TradePeriodPC.NumBarsPerYear, tSettings.tCommissions, anLongScore, anShortScore, anSig, anExitSig, nNumChartedSig, aoFulcrums, nRec, nStartRec + nNumRec - 1, MechanicalExits(), True, moTemplate, msUniqueID, msStrategyDisplayName, mnEntryType)

                                    If Not aoFulcrums Is Nothing AndAlso aoFulcrums.Length > 0 Then
                                        With aoFulcrums(0)
                                            ' In this single-line If, both statements joined by
                                            ' ":" belong to the Then part. The first order, and
                                            ' every order when AdjustPosition is on, is tied to
                                            ' the current fulcrum and remembers it; later orders
                                            ' reuse the remembered record.
                                            If moFulcrum.AdjustPosition Or nOrder = 0 Then .nFulcrumRec = nFulcrum : nFulcrumRecord = nFulcrum Else .nFulcrumRec = nFulcrumRecord

                                            .nFulcrumEndRec = .nExitRec
                                            .bMechanical = True
                                            ' The finished trade replaces the placeholder at index
                                            ' nOrders, so each fulcrum keeps one order entry per
                                            ' trade.
                                            ReDim Preserve aoOrders(nOrders)
                                            aoOrders(nOrders) = aoFulcrums(0)

                                            DetermineDirection(bLongActive, bShortActive, aoOrders(nOrders))

                                            nOrders += 1
                                            nOrder += 1
                                            ' An exit record of 0 means the plan produced no exit
                                            ' for this entry, so the entry bit just set on this
                                            ' bar is cleared again.
                                            If .nExitRec = 0 Then anSig(nRec) = anSig(nRec) And (Not nOrderSig) 'in case the entry in the fulcrums triggered a stop right away this trade....eliminate it for now.

                                            ' Both indexes jump to one before the exit, so the
                                            ' next step resumes on the exit bar. Example: an exit
                                            ' at 40 while scanning bar 30 sets nRec to 39, and
                                            ' Next moves to 40.
                                            If .nExitRec > nFulcrum Then nFulcrum = .nExitRec - 1
                                            If .nExitRec > nRec Then nRec = .nExitRec - 1

                                            ' The window ends when the trade runs to the last
                                            ' record or past the window, closes with a gross
                                            ' profit, or uses up the re-activations. With
                                            ' ReActivateCount 5, the sixth order ends the window.
                                            If .nExitRec = nNumChartedSig - 1 OrElse .nExitRec > nEndFulcrum OrElse .fProfitPctGross > 0 OrElse moFulcrum.ReActivateCount < nOrder Then
                                                Exit For    'we must get out under these conditions...
                                            End If
                                        End With
                                    End If

                                    'prepare next fulcrum
                                    PrepareNextFulcrum(nFulcrum, nEndFulcrum, nSig, nOrders, aoOrders)

                                    If moFulcrum.AdjustPosition Then aoOrders(nOrders).nFulcrumRec = nFulcrum + 1 Else aoOrders(nOrders).nFulcrumRec = nFulcrumRecord
                                    DetermineDirection(bLongActive, bShortActive, aoOrders(nOrders))
                                    bArmed = False   'make sure it stays in line before trading again
                                    nFulcrum += 1
                                    ' With AdjustPosition on, the armed prices move to the next
                                    ' record's position levels, so a re-entry tracks the moving
                                    ' position line instead of the original one.
                                    If moFulcrum.AdjustPosition AndAlso nFulcrum < nNumChartedSig Then
                                        If bLongPosition Then fArmedPriceLong = anPositionLong(nFulcrum)
                                        If bShortPosition Then fArmedPriceShort = anPositionShort(nFulcrum)
                                    End If
                                End If
                            End If
                        Next nRec

                        ' When the scan ends without filling the current placeholder, it is
                        ' counted, so it is kept as an order with no trade.
                        If aoOrders.Length > nOrders Then nOrders += 1
                        ' If the last bar gave no action, the For loop has left nRec one past the
                        ' window end, so this puts nFulcrum on the window end and the outer
                        ' increment moves past the window. Example: window 10 to 14 leaves nRec
                        ' 15, so nFulcrum becomes 14 and then 15.
                        If nAction = IOrder.enuOrderAction.enuNoAction Then nFulcrum = nRec - 1
                    End If
                End If
                nFulcrum += 1
            End While
            ' Writes the generated entry bits and the adjusted scores for every record as this
            ' block's vote line.
            oSignals.SetVoteLineRange(oPeriodicity.Periodicity, oPeriodicity.Compression, 0, nNumChartedSig, anSig, Nothing, anLongScore, anShortScore)
            ' Without any orders, the tick count is not advanced and no timing is traced.
            If aoOrders Is Nothing Then Exit Sub
            oSignals.SetOrders(oPeriodicity.Periodicity, oPeriodicity.Compression, aoOrders.Length, aoOrders)
            ' Bumping the tick count for this bar size marks the stored signals and orders as
            ' updated.
            oSignals.TickCount(oPeriodicity.Periodicity, oPeriodicity.Compression) = oSignals.TickCount(oPeriodicity.Periodicity, oPeriodicity.Compression) + 1
            TraceTiming(lStartTime, "Analyzing Fulcrums: ")
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub
#End Region

    Public Overrides Sub Plot(ByVal sUniqueID As String, ByVal sName As String, ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal oSymbol As INSSymbol, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByVal oPlot As CSystemPlotExBase, ByVal oDisplaySettings As INSDisplaySettings, ByRef tSettings As TypeAnalyzeSettings)
        Dim sNativeInfo As String = String.Empty
        Try
            ' Plot can run on an instance that has not run Analyze, so the trade-plan block is
            ' given the template and strategy path before it draws trades.
            If moTradePlanBlock.BaseTemplate Is Nothing Then
                moTradePlanBlock.BaseTemplate = moTemplate
            End If
            If moTradePlanBlock.msStrategyPath Is Nothing OrElse moTradePlanBlock.msStrategyPath.Length = 0 Then
                moTradePlanBlock.msStrategyPath = msStrategyPath
            End If
            moTradePlanBlock.Plot(sUniqueID, sName, oDP, nPeriodicity, nCompression, nStartRec, nNumRec, oSymbol, oResult, oSignals, oPlot, oDisplaySettings, tSettings)

            'plot the fulcrums
            If goBrokerManager.GlobalTradePlanManager Is Nothing Then Exit Sub
            ' The fulcrum lines are drawn with the broker's global fulcrum manager, not
            ' moFulcrumMgr, and are skipped when that manager is not available.
            If goBrokerManager.GlobalTradePlanManager.FulcrumManager Is Nothing Then Exit Sub

            PlotFulcrums(sUniqueID, msStrategyDisplayName, oDP, nStartRec, nNumRec, oPlot, True, moFulcrum, goBrokerManager.GlobalTradePlanManager.FulcrumManager, mnEntryType, oSignals, oDisplaySettings)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub


    Private Sub PlotFulcrums(ByVal sUniqueID As String, ByVal sStrategyName As String, ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal oPlot As CSystemPlotExBase, ByVal bFulcrum As Boolean, ByVal oFulcrum As IFulcrum, ByVal oFulcrumMgr As IFulcrumManager, ByVal nEntryType As ITradePlan.enuEntryType, ByVal oSignals As CVotingSignalsBase, ByVal oDisplaySettings As INSDisplaySettings)
        Dim afPositionLong() As Single
        Dim afPositionShort() As Single
        Dim bLongPosition As Boolean
        Dim bShortPosition As Boolean
        Dim nRec As Integer
        Dim nStartSig As Integer
        Dim nNumSig As Integer
        Dim fLongPosition As Single
        Dim fShortPosition As Single
        Dim anPrice As Single()()
        Dim anHiLo As Single()()
        Dim anColor As Integer()
        Dim anWidth As Short()
        Dim bLongActive As Boolean
        Dim bShortActive As Boolean
        Dim nPrevColor As Integer()
        Dim nPrevWidth As Short()
        Dim nPrevStyle As enuLineStyle()
        Dim atFulcrumPlotInfo() As CPlottableBase.TypeFulcrumPlotInfo
        Dim eFulcrumPlotStyle As enuLineStyle
        Dim sStrategyFileName As String
        Dim oSignalVoteLine As CVotingSignalsBase
        Dim aoOrders() As COrderStrategy
        Dim anSig() As Integer
        Dim anExitSig() As Integer
        Dim anLongScore As Short()
        Dim anShortScore As Short()

        ' Fulcrum lines are drawn only for indicator plots or when no plot target is given.
        If oPlot Is Nothing OrElse oPlot.PlotType = enuPlotType.enuPlotTypeIndicator Then

            sStrategyFileName = System.IO.Path.GetFileNameWithoutExtension(msStrategyPath)
            ' With several child signals, the vote line belongs to the child whose UniqueID equals
            ' the strategy file name; if several match, the last one wins.
            If oSignals.NumChildSignals > 1 Then
                For nRec = 0 To oSignals.NumChildSignals - 1
                    If oSignals.ChildSignals(nRec).UniqueID = sStrategyFileName Then
                        oSignalVoteLine = oSignals.ChildSignals(nRec).GetSignals(sUniqueID)
                    End If
                Next nRec
            Else
                oSignalVoteLine = oSignals.GetSignals(sUniqueID)
            End If
            If oSignalVoteLine Is Nothing Then Exit Sub

            oSignalVoteLine.VotedSignals(oDP.Periodicity, oDP.Compression, anSig, anExitSig, Nothing, anLongScore, anShortScore)
            oSignalVoteLine.GetOrders(oDP.Periodicity, oDP.Compression, aoOrders)
            If aoOrders Is Nothing Then Exit Sub
            ' The position scripts are run again here because the stored orders hold only records,
            ' not price levels. Nothing is drawn when neither script produces data.
            If bFulcrum Then bFulcrum = CalculateFulcrumPosition(sStrategyName, sUniqueID, oDP, afPositionLong, afPositionShort, bLongPosition, bShortPosition)
            If Not bFulcrum Then Exit Sub

            '---------------- Plot Fulcrums ---------------
            ReDim atFulcrumPlotInfo(3)

            ' These names also build the display-setting keys "Fulcrum_<name>", so renaming one
            ' loses any colour, width and style the user saved for it.
            atFulcrumPlotInfo(0).sName = "Long Position"
            atFulcrumPlotInfo(1).sName = "Short Position"
            atFulcrumPlotInfo(2).sName = "Trade Cushion"
            atFulcrumPlotInfo(3).sName = "Fulcrum Zone"

            ' Defaults are black, width 1, with solid lines for both positions and dash-dot for
            ' the two cushion lines. The style switches once the index passes 1 and stays dash-dot
            ' for the rest.
            eFulcrumPlotStyle = enuLineStyle.enuLineStyleSolid
            For nRec = 0 To atFulcrumPlotInfo.Length - 1
                atFulcrumPlotInfo(nRec).nColor = oDisplaySettings.LineColor("Fulcrum_" & atFulcrumPlotInfo(nRec).sName, "Color", System.Drawing.ColorTranslator.ToWin32(System.Drawing.Color.Black))
                atFulcrumPlotInfo(nRec).nWidth = oDisplaySettings.LineWidth("Fulcrum_" & atFulcrumPlotInfo(nRec).sName, "Width", 1)
                If nRec > 1 Then
                    eFulcrumPlotStyle = enuLineStyle.enuLineStyleDashDot
                End If
                atFulcrumPlotInfo(nRec).nStyle = oDisplaySettings.LineStyle("Fulcrum_" & atFulcrumPlotInfo(nRec).sName, "Style", eFulcrumPlotStyle)
            Next nRec

            For Each oOrder As COrderStrategy In aoOrders
                ' Only orders that exit inside the visible range are drawn. With nStartRec 100 and
                ' nNumRec 50, exits from 100 to 149 qualify.
                If oOrder.nExitRec >= nStartRec And oOrder.nExitRec <= nStartRec + nNumRec - 1 Then
                    nStartSig = oOrder.nFulcrumRec
                    ' An order whose fulcrum record is 0 is skipped.
                    If bFulcrum And nStartSig > 0 Then
                        If bLongPosition Then fLongPosition = afPositionLong(nStartSig)
                        If bShortPosition Then fShortPosition = afPositionShort(nStartSig)
                        ' Levels are recomputed for each order's own fulcrum bar, so the cushion
                        ' lines drawn next belong to that order and not to the last one analyzed.
                        oFulcrumMgr.EstablishFulcrumLevels(oDP, nStartSig, fLongPosition, fShortPosition, oFulcrum)
                        ' Uses the same side rules as Analyze, except that the direction comes
                        ' from the order's bLong flag instead of the raw signal value.
                        bLongActive = (bLongPosition AndAlso nEntryType <> ITradePlan.enuEntryType.enuShorts AndAlso CBool(IIf(oFulcrum.RespectSignalDirection, oOrder.bLong, True)))
                        bShortActive = (bShortPosition AndAlso nEntryType <> ITradePlan.enuEntryType.enuLongs AndAlso CBool(IIf(oFulcrum.RespectSignalDirection, Not oOrder.bLong, True)))

                        'Consider direction when plotting the fulcrum levels, too
                        If bLongActive Then
                            'plot the long position lines
                            PlotLine(nStartSig, fLongPosition, oOrder.nFulcrumEndRec, fLongPosition, nNumSig, anPrice, anHiLo, anColor, anWidth, nNumSig)
                            ' Each PlotLine adds one horizontal segment from the fulcrum bar to
                            ' the fulcrum end. The matching AddFulcrumDiplayLine call styles that
                            ' line, so the two calls must stay paired.
                            AddFulcrumDiplayLine(nNumSig, atFulcrumPlotInfo(0), nPrevColor, nPrevWidth, nPrevStyle)
                        End If

                        'plot the short position lines
                        If bShortActive Then
                            PlotLine(nStartSig, fShortPosition, oOrder.nFulcrumEndRec, fShortPosition, nNumSig, anPrice, anHiLo, anColor, anWidth, nNumSig)
                            AddFulcrumDiplayLine(nNumSig, atFulcrumPlotInfo(1), nPrevColor, nPrevWidth, nPrevStyle)
                        End If

                        If oFulcrum.TradingCushionActive Then
                            If bLongActive Then
                                ' The long side shows the upper trading cushion and the short side
                                ' the lower one, following the levels that EstablishFulcrumLevels
                                ' just set.
                                PlotLine(nStartSig, oFulcrum.TradingUpperCushionLevel, oOrder.nFulcrumEndRec, oFulcrum.TradingUpperCushionLevel, nNumSig, anPrice, anHiLo, anColor, anWidth, nNumSig)
                                AddFulcrumDiplayLine(nNumSig, atFulcrumPlotInfo(2), nPrevColor, nPrevWidth, nPrevStyle)
                            End If

                            If bShortActive Then
                                PlotLine(nStartSig, oFulcrum.TradingLowerCushionLevel, oOrder.nFulcrumEndRec, oFulcrum.TradingLowerCushionLevel, nNumSig, anPrice, anHiLo, anColor, anWidth, nNumSig)
                                AddFulcrumDiplayLine(nNumSig, atFulcrumPlotInfo(2), nPrevColor, nPrevWidth, nPrevStyle)
                            End If
                        End If

                        If oFulcrum.FulcrumCushionActive Then
                            If bLongActive Then
                                PlotLine(nStartSig, oFulcrum.FulcrumUpperCushionLevel, oOrder.nFulcrumEndRec, oFulcrum.FulcrumUpperCushionLevel, nNumSig, anPrice, anHiLo, anColor, anWidth, nNumSig)
                                AddFulcrumDiplayLine(nNumSig, atFulcrumPlotInfo(3), nPrevColor, nPrevWidth, nPrevStyle)
                            End If
                            If bShortActive Then
                                PlotLine(nStartSig, oFulcrum.FulcrumLowerCushionLevel, oOrder.nFulcrumEndRec, oFulcrum.FulcrumLowerCushionLevel, nNumSig, anPrice, anHiLo, anColor, anWidth, nNumSig)
                                AddFulcrumDiplayLine(nNumSig, atFulcrumPlotInfo(3), nPrevColor, nPrevWidth, nPrevStyle)
                            End If
                        End If
                    End If
                End If
            Next oOrder
            'Plot fulcrum lines
            PlotPriceMultiLine(oPlot, 0, oDP.NumRec - 1, anPrice, anHiLo, anColor, anWidth, nNumSig, nPrevColor, nPrevStyle, nPrevWidth)
        End If

    End Sub

    Private Sub AddFulcrumDiplayLine(ByVal nNumLines As Integer, ByVal atFulcrumInfo As CPlottableBase.TypeFulcrumPlotInfo, ByRef anLineColor() As Integer, ByRef anLineWidth() As Short, ByRef anLineStyle() As enuLineStyle)
        Dim nSize As Integer
        ' nNumLines is the line count after the new line was added, so the style goes into slot
        ' nNumLines - 1; a count of 0 has nothing to style.
        If nNumLines = 0 Then Exit Sub
        If Not anLineColor Is Nothing Then nSize = anLineColor.Length
        ' The three style arrays grow together in steps of 16. Example: the first call sees size 0
        ' and count 1, grows to 16 and writes slot 0; a count of 16 grows the arrays to 32.
        If nNumLines + 1 > nSize Then
            nSize += 16
            ReDim Preserve anLineColor(nSize - 1)
            ReDim Preserve anLineWidth(nSize - 1)
            ReDim Preserve anLineStyle(nSize - 1)
        End If
        anLineColor(nNumLines - 1) = atFulcrumInfo.nColor
        anLineWidth(nNumLines - 1) = atFulcrumInfo.nWidth
        anLineStyle(nNumLines - 1) = atFulcrumInfo.nStyle

    End Sub

#Region "Fulcrum Position"

    Friend Function CalculateFulcrumPosition(ByVal sStrategyName As String, ByVal sUniqueID As String, ByVal oDP As EldeLin.CNSDPBase, ByRef afPositionLong() As Single, ByRef afPositionShort() As Single, ByRef bLongPosition As Boolean, ByRef bShortPosition As Boolean) As Boolean
        Dim sScript As String
        Dim oVBAFunctionFloatLong As CVBAFuncFloat
        Dim oVBAFunctionFloatShort As CVBAFuncFloat
        Dim oIndiLib As EldeLin.CIndicatorLibBase

        ' A new indicator library is created for each call and handed to both position scripts.
        oIndiLib = New CIndicatorLib()

        ' Looked up by the name SaveScripts builds from the same strategy name and block ID,
        ' followed by "PositionLong" or "PositionShort".
        sScript = OSVBA.CIDE.ScriptNameFix(sStrategyName & "_" & sUniqueID & "_PositionLong")
        oVBAFunctionFloatLong = New CVBAFuncFloat(sScript)
        ' GetFloatData fills the array with one level per record and reports whether that script
        ' produced data; each script object is disposed right after use.
        bLongPosition = oVBAFunctionFloatLong.GetFloatData(oDP, oIndiLib, afPositionLong)
        oVBAFunctionFloatLong.Dispose()

        sScript = OSVBA.CIDE.ScriptNameFix(sStrategyName & "_" & sUniqueID & "_PositionShort")
        oVBAFunctionFloatShort = New CVBAFuncFloat(sScript)
        bShortPosition = oVBAFunctionFloatShort.GetFloatData(oDP, oIndiLib, afPositionShort)
        oVBAFunctionFloatShort.Dispose()

        ' Callers proceed when at least one side has levels. Each side's own flag decides whether
        ' it trades or is drawn.
        Return (bLongPosition Or bShortPosition)
    End Function
#End Region

    Public Overrides Sub GetCurrentStops(ByVal sUniqueId As String, ByVal oDP As CNSDPBase, ByVal oSignals As CVotingSignalsBase, ByVal oResult As CVotingResultBase, ByRef tSettings As TypeAnalyzeSettings, ByVal oStopInfo As CStopInfoBase)
    End Sub
    Public Overrides Sub ClickTrack(ByVal nButton As Short, ByVal nShift As Short, ByVal sUniqueID As String, ByVal oDP As CNSDPBase, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tSettings As TypeAnalyzeSettings, ByVal sName As String, ByVal nType As enuTrackType)
    End Sub

    Public Overrides Sub ClickVote(ByVal nButton As Short, ByVal nShift As Short, ByVal sStrategyID As String, ByVal sBlockID As String, ByVal oDP As CNSDPBase, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As INSSymbol, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lRec As Integer, ByVal sStrategyPath As String)
        Dim sNativeInfo As String = String.Empty
        Try
            ' A plain left click opens the assistant, and a shift plus left click runs the vote
            ' probe.
            If nButton = 1 And nShift = 0 Then
                DoAssistant(oDP, oResult)
            ElseIf nButton = 1 And nShift = 1 Then
                DoVoteProbe(oDP, oSignals, lRec)
            End If
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub


    '---------------- Check Exits Mechanical ------------
    Public Overrides Function MechanicalExits() As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            ' Mechanical exits are turned off when any condition in either plan uses a
            ' next-pivot-point stop; otherwise, including with no template, they stay on. The
            ' result is passed to ApplyPlan in Analyze.
            If Not moTemplate Is Nothing Then
                For Each oStep As ITradeStep In moTemplate.LongPlan.Steps
                    For Each oCondition As ITradeCondition In oStep.Conditions
                        If Not oCondition.Stop Is Nothing AndAlso TypeOf (oCondition.Stop) Is CStops_NextPivotPoint Then
                            Return False
                        End If
                    Next
                Next
                For Each oStep As ITradeStep In moTemplate.ShortPlan.Steps
                    For Each oCondition As ITradeCondition In oStep.Conditions
                        If Not oCondition.Stop Is Nothing AndAlso TypeOf (oCondition.Stop) Is CStops_NextPivotPoint Then
                            Return False
                        End If
                    Next
                Next
            End If
            Return True
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    '- Will not optimize
    Public Overrides Function NoOptimization() As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            ' Optimization is reported as possible only when no fulcrum is loaded.
            If moFulcrum Is Nothing Then Return False

            Return True
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Overrides ReadOnly Property VBAScriptNotifyName() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return Name()
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property VBAScriptNotifyPriority() As enumNotifyPriority
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return enumNotifyPriority.enuLowest
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides Sub VBAScriptDeleted(ByVal nType As enumVBAScriptType, ByVal sProgID As String)
        Dim sNativeInfo As String = String.Empty
        Try
            ' Only deleted trade-plan scripts matter, and only after a load has set the strategy
            ' path.
            If nType <> enumVBAScriptType.enuTradePlans Then Exit Sub
            If msStrategyPath Is Nothing Then Exit Sub
            moTradePlanMgr.UpdateSDKCollections()
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Sub VBAScriptChanged(ByRef anType() As enumVBAScriptType, ByRef asProgID() As String)
        Dim sNativeInfo As String = String.Empty
        Dim bTPFunction As Boolean
        Try
            If msStrategyPath Is Nothing Then Exit Sub

            ' A single trade-plan script anywhere in the changed list is enough to refresh the
            ' collections and re-prepare both plans' VBA stops.
            For nIndex As Integer = 0 To anType.Length - 1
                If CType(anType.GetValue(nIndex), enumVBAScriptType) = enumVBAScriptType.enuTradePlans Then
                    bTPFunction = True
                    Exit For
                End If
            Next nIndex

            If bTPFunction Then
                moTradePlanMgr.UpdateSDKCollections()
                If Not moTemplate Is Nothing Then
                    moTradePlanBlock.PrepareVBAStops(moTemplate.LongPlan)
                    moTradePlanBlock.PrepareVBAStops(moTemplate.ShortPlan)
                End If
            End If
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub
    Public Overrides Sub VBAScriptChangedFinalCall()
    End Sub
    Public Overrides Sub DelegatesUpdated(ByVal nType As enuVBACompileProject)
        Dim sNativeInfo As String = String.Empty
        Try
            ' The four project-wide compile kinds are ignored; any other delegate update
            ' re-prepares the VBA stops of both plans.
            If nType = enuVBACompileProject.enuCompileAll Then Exit Sub
            If nType = enuVBACompileProject.enuCompileAllUserDefined Then Exit Sub
            If nType = enuVBACompileProject.enuCompileOuterloop Then Exit Sub
            If nType = enuVBACompileProject.enuCompileGlobal Then Exit Sub

            If Not moTemplate Is Nothing Then
                moTradePlanBlock.PrepareVBAStops(moTemplate.LongPlan)
                moTradePlanBlock.PrepareVBAStops(moTemplate.ShortPlan)
            End If
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub
#End Region

#Region "Interface Functions"

    Friend Sub SaveINISettings(ByVal oIni As CIni)

        ' The key names must match those LoadFulcrumData reads. Enum values are stored as Integer,
        ' and moFulcrum must be set before this runs.
        oIni.SaveData("Settings", "AccountName", moFulcrum.AccountName)
        oIni.SaveData("Settings", "InitialQuantity", moFulcrum.InitialQuantity)
        oIni.SaveData("Settings", "TradeCondition", CInt(moFulcrum.TradeCondition))
        oIni.SaveData("Settings", "TradePlan", moFulcrum.TradePlan)
        oIni.SaveData("Settings", "ArmedRule", CInt(moFulcrum.ArmedRule))
        oIni.SaveData("Settings", "TradeRule", CInt(moFulcrum.TradeRule))

        oIni.SaveData("Settings", "PeriodsActive", moFulcrum.PeriodsActive)
        oIni.SaveData("Settings", "AlwaysActive", moFulcrum.AlwaysActive)
        oIni.SaveData("Settings", "ReActivateCount", moFulcrum.ReActivateCount)
        oIni.SaveData("Settings", "AdjustPosition", moFulcrum.AdjustPosition)

        oIni.SaveData("Settings", "TradingCushionActive", moFulcrum.TradingCushionActive)
        oIni.SaveData("Settings", "TradingCushion", moFulcrum.TradingCushion)
        oIni.SaveData("Settings", "TradingCushionUnit", CInt(moFulcrum.TradingCushionUnit))
        oIni.SaveData("Settings", "FulcrumCushionActive", moFulcrum.FulcrumCushionActive)
        oIni.SaveData("Settings", "FulcrumCushion", moFulcrum.FulcrumCushion)
        oIni.SaveData("Settings", "FulcrumCushionUnit", CInt(moFulcrum.FulcrumCushionUnit))
        oIni.SaveData("Settings", "ATRPeriods", moFulcrum.ATRPeriods)
        oIni.SaveData("Settings", "ArmWithinZone", moFulcrum.ArmWithinZone)

        ' The property is saved under the key "RespectDirection", which LoadFulcrumData reads back
        ' under the same key.
        oIni.SaveData("Settings", "RespectDirection", moFulcrum.RespectSignalDirection)

        oIni.SaveData("Settings", "PositionLong", msPositionLong)
        oIni.SaveData("Settings", "PositionShort", msPositionShort)

        ' Saved in its own section, which is where ApplySettings reads it.
        oIni.SaveData("TradePlanExecution", "EnterTrades", CInt(mnEntryType))

        oIni.SaveData("General", "SettingsDate", mdSettingsDate)

    End Sub

    Private Sub LoadFulcrumData(ByVal oIni As CIni)

        ' Every load starts from a new fulcrum instance. For a block with no stored keys this
        ' gives PeriodsActive 5, ReActivateCount 5, both cushions active, ATRPeriods 14, and "C"
        ' as both position expressions.
        moFulcrum = moFulcrumMgr.InitializeFulcrum
        moFulcrum.AccountName = oIni.LoadData("Settings", "AccountName", "Default")
        moFulcrum.InitialQuantity = oIni.LoadData("Settings", "InitialQuantity", 100)
        moFulcrum.TradeCondition = CType(oIni.LoadData("Settings", "TradeCondition", 2), IFulcrum.enuFulcrumTradeCondition)
        moFulcrum.TradePlan = oIni.LoadData("Settings", "TradePlan", "Default")
        moFulcrum.ArmedRule = CType(oIni.LoadData("Settings", "ArmedRule", 0), IFulcrum.enuFulcrumArmedRule)
        moFulcrum.TradeRule = CType(oIni.LoadData("Settings", "TradeRule", 0), IFulcrum.enuFulcrumTradeRule)

        moFulcrum.PeriodsActive = oIni.LoadData("Settings", "PeriodsActive", 5)
        moFulcrum.AlwaysActive = oIni.LoadData("Settings", "AlwaysActive", False)
        moFulcrum.ReActivateCount = oIni.LoadData("Settings", "ReActivateCount", 5)
        moFulcrum.AdjustPosition = oIni.LoadData("Settings", "AdjustPosition", False)

        moFulcrum.TradingCushionActive = oIni.LoadData("Settings", "TradingCushionActive", True)
        moFulcrum.TradingCushion = oIni.LoadData("Settings", "TradingCushion", 1.0)
        moFulcrum.TradingCushionUnit = CType(oIni.LoadData("Settings", "TradingCushionUnit", 1), IOrder.enuOffsetUnit)
        moFulcrum.FulcrumCushionActive = oIni.LoadData("Settings", "FulcrumCushionActive", True)
        moFulcrum.FulcrumCushion = oIni.LoadData("Settings", "FulcrumCushion", 0.75)
        moFulcrum.FulcrumCushionUnit = CType(oIni.LoadData("Settings", "FulcrumCushionUnit", 1), IOrder.enuOffsetUnit)
        moFulcrum.ATRPeriods = oIni.LoadData("Settings", "ATRPeriods", 14)
        moFulcrum.ArmWithinZone = oIni.LoadData("Settings", "ArmWithinZone", True)
        moFulcrum.RespectSignalDirection = oIni.LoadData("Settings", "RespectDirection", False)
        msPositionLong = oIni.LoadData("Settings", "PositionLong", "C")
        msPositionShort = oIni.LoadData("Settings", "PositionShort", "C")


    End Sub

#End Region

#Region "Menu Actions"

    Public Sub DoAssistant(ByVal oDP As CNSDPBase, ByVal oResult As CVotingResultBase)
        Dim sNativeInfo As String = String.Empty
        Try
            Dim oForm As FrmSystemAssistant
            Dim sTitle As String
            Dim sSystemID As String

            ' The title and system ID both come from the block's unique ID. The form is shown
            ' modally and disposed when it closes.
            sTitle = "Assistant for " & msUniqueID

            sSystemID = msUniqueID

            oForm = New FrmSystemAssistant(sTitle, Nothing, sSystemID, "", "", "", "", False, enuSystemClass.enuSystemClassPattern)
            oForm.ShowDialog()
            oForm.Dispose()
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Sub DoVoteProbe(ByVal oDP As CNSDPBase, ByVal oSignals As CVotingSignalsBase, ByVal nRec As Integer)
    End Sub


#End Region

#Region "Helper Functions"

    Private Sub DetermineDirection(ByVal bFulcrumLong As Boolean, ByVal bFulcrumShort As Boolean, ByRef oOrder As COrderStrategy)
        Dim bSignalAllowed As Boolean
        bSignalAllowed = True

        ' bSignalAllowed is always True, so each test reduces to the booleans themselves: both
        ' sides give -8, long only gives -1, short only gives -4, and neither leaves
        ' nFulcrumDirection unchanged.
        If bSignalAllowed = (bFulcrumLong And bFulcrumShort) Then
            oOrder.nFulcrumDirection = -8
        ElseIf bSignalAllowed = bFulcrumLong Then
            oOrder.nFulcrumDirection = -1
        ElseIf bSignalAllowed = bFulcrumShort Then
            oOrder.nFulcrumDirection = -4
        End If
    End Sub


    Private Sub PrepareNextFulcrum(ByVal nRec As Integer, ByVal nFulcrumEndRec As Integer, ByVal nSig As Integer, ByVal nNumOrders As Integer, ByRef aoOrders() As COrderStrategy)

        ' Grows the array to nNumOrders + 1 entries and replaces whatever sat at that index with a
        ' new order.
        ReDim Preserve aoOrders(nNumOrders)
        aoOrders(nNumOrders) = New COrderStrategy
        aoOrders(nNumOrders).nFulcrumRec = nRec
        aoOrders(nNumOrders).nFulcrumEndRec = nFulcrumEndRec
        aoOrders(nNumOrders).bMechanical = True
        aoOrders(nNumOrders).sSource = msUniqueID
        ' Under Option Strict Off the masked Integer converts to Boolean, so any nonzero SIG_LONG
        ' bit gives True.
        aoOrders(nNumOrders).bLong = nSig And modSignals.SIG_LONG
    End Sub

    Friend Function ApplyPlan(ByVal oDP As CNSDPBase, ByVal oOTDP As COTDPBase, ByVal anTBO() As Integer, ByVal afClose() As Single, ByVal nNumBarsPerYear As Integer, ByVal tCommissions As TypeTradeCommissions, ByVal anLongScore() As Short, ByVal anShortScore() As Short, ByRef anSig() As Integer, ByVal anExitSig() As Integer, ByVal nNumSig As Integer, ByRef aoOrders() As COrderStrategy, ByVal nBeg As Integer, ByVal nEnd As Integer, ByVal bMechanicalExits As Boolean) As Integer
        ' Exposes the same plan application Analyze uses, with the fulcrum flag fixed to True and
        ' this block's template, ID, display name and entry type supplied.
        Return moTradePlanBlock.ApplyPlan(oDP, oOTDP, anTBO, afClose, nNumBarsPerYear, tCommissions, anLongScore, anShortScore, anSig, anExitSig, nNumSig, aoOrders, nBeg, nEnd, bMechanicalExits, True, moTemplate, msUniqueID, msStrategyDisplayName, mnEntryType)

    End Function
    Private Function DetermineOrderAction(ByVal bArmedLong As Boolean, ByVal bArmedShort As Boolean, ByVal nFulcrumRec As Integer, ByVal nCurrentRec As Integer, ByVal oDP As CNSDPBase, ByVal fLongPosition As Single, ByVal fShortPosition As Single) As IOrder.enuOrderAction
        Dim fClose As Single
        Dim nActionIn As IOrder.enuOrderAction
        Dim nLongAction As IOrder.enuOrderAction
        Dim nShortAction As IOrder.enuOrderAction

        nLongAction = IOrder.enuOrderAction.enuNoAction
        nShortAction = IOrder.enuOrderAction.enuNoAction
        ' The shared fulcrum is reused for both sides: its state is reset first, and each armed
        ' side then overwrites its condition and prices before being analyzed.
        moFulcrum.State = IFulcrum.enuFulcrumState.enuExpired

        If bArmedLong Then
            moFulcrum.ArmedCondition = IFulcrum.enuFulcrumTradeCondition.enuLong
            moFulcrum.TradeCondition = moFulcrum.ArmedCondition
            moFulcrum.Price1 = fLongPosition
            moFulcrum.Price2 = moFulcrum.Price1
            nLongAction = moFulcrumMgr.AnalyzeFulcrum(moFulcrum, oDP, nFulcrumRec, nCurrentRec, True, fClose)
        End If

        If bArmedShort Then
            moFulcrum.ArmedCondition = IFulcrum.enuFulcrumTradeCondition.enuShort
            moFulcrum.TradeCondition = moFulcrum.ArmedCondition
            moFulcrum.Price1 = fShortPosition
            moFulcrum.Price2 = moFulcrum.Price1
            nShortAction = moFulcrumMgr.AnalyzeFulcrum(moFulcrum, oDP, nFulcrumRec, nCurrentRec, True, fClose)
        End If

        ' When both sides would trade on the same bar, the bar's direction decides: a close at or
        ' above the open buys, otherwise it sells short. For example, open 10.2 and close 10.5
        ' gives a buy.
        If nLongAction = IOrder.enuOrderAction.enuBuy And nShortAction = IOrder.enuOrderAction.enuSellShort Then
            If oDP.Close(nCurrentRec) >= oDP.Open(nCurrentRec) Then
                nActionIn = IOrder.enuOrderAction.enuBuy
            Else
                nActionIn = IOrder.enuOrderAction.enuSellShort
            End If
        ElseIf nLongAction = IOrder.enuOrderAction.enuBuy Then
            nActionIn = nLongAction
        Else
            nActionIn = nShortAction
        End If

        Return nActionIn

    End Function


#End Region

#Region "Properties"

    Public Property OneOrderOnly() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                OneOrderOnly = mbOneOrderOnly
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbOneOrderOnly = Value
        End Set
    End Property
#End Region

#Region "Script Creation and Compiling"

    Private Function SaveScripts(ByVal sVBARootName As String) As Boolean
        Dim sError As String
        Dim sScript As String
        Dim sSymbol As String

        sSymbol = System.IO.Path.GetFileNameWithoutExtension(msStrategyPath)

        ' Only non-blank expressions become scripts, written as a boolean function whose body is
        ' "Return " plus the expression, so "C" becomes "Return C".
        If msPositionLong.Trim.Length > 0 Then
            sScript = sVBARootName & "PositionLong"  'this name is also used in CalculateFulcrumPosition()
            OSVBA.CIDE.SaveScript(enumVBAScriptType.enuBoolFunc, sSymbol, sScript, "Return " & msPositionLong, True)
        End If

        If msPositionShort.Trim.Length > 0 Then
            sScript = sVBARootName & "PositionShort" 'this name is also used in CalculateFulcrumPosition()
            OSVBA.CIDE.SaveScript(enumVBAScriptType.enuBoolFunc, sSymbol, sScript, "Return " & msPositionShort, True)
        End If

        ' The global project is compiled into the strategy's symbol; any error text makes the
        ' method return False.
        OSVBA.CIDE.GetInstance().Compile(enuVBACompileProject.enuCompileGlobal, sSymbol, False, False, False, False, Nothing, sError)

        If sError Is Nothing OrElse sError.Length = 0 Then
            Return True
        Else
            Return False
        End If

    End Function

#End Region
    Private Sub CheckVersion(ByVal oIni As CIni, ByVal oConn As CADOConnection)
        Dim sVersion As String

        ' The stored version is read only after UpdateVersion has run on the INI.
        UpdateVersion(oIni)

        '---------------- Check Version ------------------------------
        sVersion = oIni.LoadData("General", "StrategyVersion", "")
        ' StrComp returns nonzero when the texts differ, ignoring case, and Option Strict Off
        ' treats that Integer as True. The upgrade block therefore runs only when the stored
        ' version differs from VERSION.
        If StrComp(sVersion, VERSION, CompareMethod.Text) Then
            ' For the oldest recognized version, the upgrade runs only when the block's data table
            ' exists; otherwise the current version is stamped and the remaining steps are
            ' skipped.
            If StrComp(sVersion, "2005 R1", CompareMethod.Text) = 0 Then 'if version is 2005 R1 then convert
                If oConn.TableExists(msUniqueID & "_Data") Then
                    moTradePlanBlock.UpdateTo2010PR3G(oConn, msUniqueID, sVersion)
                    oIni.SaveData("General", "StrategyVersion", sVersion)
                Else 'new block without 2005 LT support... just save current version
                    oIni.SaveData("General", "StrategyVersion", VERSION)
                    Exit Sub
                End If
            End If
            ' The steps cascade: each later If tests whatever sVersion holds after the previous
            ' step, and that value is saved after each call. A stored version that matches none of
            ' the steps, including an empty one, is left unchanged.
            If StrComp(sVersion, "2010 PR3G", CompareMethod.Text) = 0 Then
                moTradePlanBlock.UpdateTo2010PR3H(oConn, msUniqueID, sVersion)
                oIni.SaveData("General", "StrategyVersion", sVersion)
            End If
            If StrComp(sVersion, "2010 PR3H", CompareMethod.Text) = 0 Then
                moTradePlanBlock.UpdateTo2010PR3I(oConn, msUniqueID, sVersion)
                oIni.SaveData("General", "StrategyVersion", sVersion)
            End If
            If StrComp(sVersion, "2010 PR3I", CompareMethod.Text) = 0 Then
                moTradePlanBlock.UpdateTo2010PR3K(oConn, msUniqueID, sVersion)
                oIni.SaveData("General", "StrategyVersion", sVersion)
            End If
            If StrComp(sVersion, "2010 PR3K", CompareMethod.Text) = 0 Then
                moTradePlanBlock.UpdateTo2010PR3L(oConn, msUniqueID, sVersion)
                oIni.SaveData("General", "StrategyVersion", sVersion)
            End If
            If StrComp(sVersion, "2010 PR3L", CompareMethod.Text) = 0 Then
                moTradePlanBlock.UpdateTo2011PR3L(oConn, msUniqueID, sVersion)
                oIni.SaveData("General", "StrategyVersion", sVersion)
            End If
            If StrComp(sVersion, "2011 PR3L", CompareMethod.Text) = 0 Then
                moTradePlanBlock.UpdateTo2011PR3X(oConn, msUniqueID, sVersion)
                oIni.SaveData("General", "StrategyVersion", sVersion)
            End If
            If StrComp(sVersion, "2011 PR3X", CompareMethod.Text) = 0 Then
                moTradePlanBlock.UpdateTo2013PR2G(oConn, msUniqueID, sVersion)
                oIni.SaveData("General", "StrategyVersion", sVersion)
            End If
        End If

    End Sub

End Class
