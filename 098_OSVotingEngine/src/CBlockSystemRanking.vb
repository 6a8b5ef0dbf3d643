' Implements a strategy block that reorders the child signal sources of a voting result by a
' chosen performance measure, and marks which of them pass minimum-threshold filters and an
' optional cap on active systems. The settings live in a handful of fields. ApplySettings fills
' them from a CIni store and SaveINISettings writes them back, and that same pair serves file
' loading and saving, serialization and the edit dialog's change detection. Analyze hands each
' call to AnalyzePC, which builds one sort entry per system or per track, ranks the entries
' through the TypeSortSignals comparer and writes the order and pass flags back into the parent
' signals. mdSettingsDate is stamped when settings change and is handed to NeedToOptimize when
' AnalyzePC decides whether a rerun is needed.
Option Explicit On

Imports System.IO
Imports EldeLin.modOTError
Imports EldeLin.modLocalize
Imports EldeLin.modMain
Imports EldeLin.CNSDPBase
Imports EldeLin.enuPeriodicity
Imports EldeLin.modEnumeration
Imports EldeLin.enuFieldType
Imports EldeLin.CStrategyBlockBase
Imports OSUtility.modAppUtils
Imports OSUtility.CStrategyBlockUtils
Imports OSUtility.CStrategyBlockUI
Imports OSUtility.CIni
Imports OSUtility.CADOConnection
Imports OSUtility.CPeriod
Imports System.Runtime.Serialization
Imports System.Runtime.InteropServices
Imports System.Security.Permissions

<Serializable()> Partial Public Class CBlockSystemRanking : Inherits CStrategyBlockBase
    Implements ISerializable
    ''' <summary>
    ''' A new block ranks by APR and keeps systems with a hit rate over 70 and more than 2
    ''' signals, without a limit on their number (the description "Rank by APR, HR > 70, Sig > 2").
    ''' These are also the defaults ApplySettings uses for a strategy that stores none.
    ''' </summary>
    Public Sub New()
        ' The default fields must be set before ApplySettings runs, because an empty CIni holds no
        ' keys and ApplySettings then falls back to these defaults for the rating, the filter bits
        ' and the limit switch.
        mnDefaultRateBy = enuSystemRate.enuAPR
        mnDefaultFilterBy = enuSystemFilter.enuHitRate Or enuSystemFilter.enuNumSignals
        mbDefaultLimitSystems = False
        ApplySettings(New CIni)
        ' A fresh block counts as changed, so the next SaveSettings stamps mdSettingsDate with the
        ' current time.
        mbDirty = True
    End Sub
    ''' <summary>
    ''' Rebuilds a block from serialized data by replaying the stored CIni snapshot written by
    ''' GetObjectData through ApplySettings.
    ''' </summary>
    Protected Sub New(ByVal oData As SerializationInfo, _
                                ByVal oContext As StreamingContext)
        ' Running the default constructor first puts the default rating and filter fields in
        ' place, so any key missing from the stored snapshot still falls back to them.
        MyClass.New()
        Dim oIni As CIni = CType(oData.GetValue("oIni", GetType(CIni)), CIni)
        ApplySettings(oIni)
        mbDirty = True
        ' The settings date is reset to the current time after loading, replacing the date the
        ' snapshot carried, so the block counts as freshly changed.
        mdSettingsDate = Now
    End Sub
    <SecurityPermission(SecurityAction.Demand, SerializationFormatter:=True)> _
    Protected Sub GetObjectData(ByVal oData As SerializationInfo, ByVal oContext As StreamingContext)
        ' The whole settings set, including the settings date, is serialized as one in-memory CIni
        ' under the single key oIni, which the deserializing constructor reads back by the same
        ' name and type.
        Dim oIni As New CIni
        SaveINISettings(oIni)
        oData.AddValue("oIni", oIni, GetType(CIni))
    End Sub
    Private Sub ISerializable_GetObjectData(ByVal oData As System.Runtime.Serialization.SerializationInfo, ByVal oContext As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
        ' The explicit interface member only forwards, so the protected GetObjectData holds all of
        ' the serialization logic.
        GetObjectData(oData, oContext)
    End Sub
    ''' <summary>
    ''' Ranking measures. Their integer values are what SaveINISettings stores under RateSystemsBy
    ''' and what ApplySettings casts back, so the stored numbers depend on them. enuNone, which has
    ''' no explicit value, becomes 5.
    ''' </summary>
    Friend Enum enuSystemRate
        enuHitRate = 1    'Do Not Change
        enuAPR = 2
        enuNetProfit = 3
        enuAvgPerTrade = 4
        enuNone    'Always keep 'none' last in the list
    End Enum
    Friend Enum enuSystemFilter    'Rules of thumb when adding new filter option: the new value should be a power of two. We should use bits to test what is on and off. Use Bitwise And.
        'Filtering options
        enuNone = 0
        enuHitRate = 1
        enuAPR = 2
        enuAvgPerTrade = 4
        enuNumSignals = 8
    End Enum
    ''' <summary>
    ''' This is the active ranking measure, read by the comparer built in AnalyzePC and by
    ''' Description and NoOptimization.
    ''' </summary>
    Private mnRateBy As enuSystemRate
    ''' <summary>
    ''' This is the fallback ApplySettings uses when a store lacks RateSystemsBy.
    ''' </summary>
    Private mnDefaultRateBy As enuSystemRate
    ''' <summary>
    ''' Bit set of enuSystemFilter flags that decides which minimums CheckFilter enforces; the Min
    ''' fields below keep their values even while their bit is off.
    ''' </summary>
    Private mnFilterBy As enuSystemFilter
    Private mnDefaultFilterBy As enuSystemFilter
    ''' <summary>
    ''' These thresholds are compared in CheckFilter. An entry fails when its value is strictly
    ''' below the minimum, so an equal value passes.
    ''' </summary>
    Private mfMinHitRate As Single
    Private mfMinAPR As Single
    Private mfMinAvgPerTrade As Single
    Private mnMinSignals As Integer
    ''' <summary>
    ''' When set, only the first mnMaxActive ranked entries keep their pass flag in AnalyzePC;
    ''' otherwise mnMaxActive is not used by the ranking.
    ''' </summary>
    Private mbLimitSystems As Boolean
    Private mbDefaultLimitSystems As Boolean
    Private mnMaxActive As Integer
    ''' <summary>
    ''' The Default setters change only fallbacks, which take effect the next time ApplySettings
    ''' runs, for example in LoadSettings or SetBlocks.
    ''' </summary>
    Friend Property DefaultRateBy() As enuSystemRate
        Get
            Return mnDefaultRateBy
        End Get
        Set(ByVal nRateBy As enuSystemRate)
            mnDefaultRateBy = nRateBy
        End Set
    End Property
    ''' <summary>
    ''' The active values behind these read-only views change only through ApplySettings,
    ''' SetParameters or GetValuesFromUI.
    ''' </summary>
    Friend ReadOnly Property RateBy() As enuSystemRate
        Get
            Return mnRateBy
        End Get
    End Property
    Friend ReadOnly Property FilterBy() As enuSystemFilter
        Get
            Return mnFilterBy
        End Get
    End Property
    Friend Property DefaultFilterBy() As enuSystemFilter
        Get
            Return mnDefaultFilterBy
        End Get
        Set(ByVal nFilter As enuSystemFilter)
            mnDefaultFilterBy = nFilter
        End Set
    End Property
    Friend Property DefaultLimitSystems() As Boolean
        Get
            Return mbDefaultLimitSystems
        End Get
        Set(ByVal bLimit As Boolean)
            mbDefaultLimitSystems = bLimit
        End Set
    End Property
    ''' <summary>
    ''' Returns the fixed block name. As in the other overridden members, an error is caught only
    ''' when FilterNativeException accepts it, and that filter also fills sNativeInfo for the log
    ''' entry; a caught error leaves the function's default return value.
    ''' </summary>
    Public Overrides Function Name() As String
        Dim sNativeInfo As String = String.Empty
        Try
            Name = "Performance"
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function
    ''' <summary>
    ''' Builds a two-line summary: first the ranking measure, then each enabled filter and the
    ''' system cap joined by commas. With the constructor defaults it gives Rank by APR, a line
    ''' break, then HR &gt; 70, Sig &gt; 2.
    ''' </summary>
    Public Overrides Function Description() As String
        Dim sNativeInfo As String = String.Empty
        Try
            Dim sDesc As String
            sDesc = TL("Rank by ")
            Select Case mnRateBy
                Case enuSystemRate.enuNone
                    sDesc = sDesc & TL("None")
                Case enuSystemRate.enuAPR
                    sDesc = sDesc & TL("APR")
                Case enuSystemRate.enuHitRate
                    sDesc = sDesc & TL("HR")
                Case enuSystemRate.enuNetProfit
                    sDesc = sDesc & TL("Net Profit")
                Case enuSystemRate.enuAvgPerTrade
                    sDesc = sDesc & TL("Avg Per Trade")
            End Select
            sDesc = sDesc & vbCrLf

            ' bNeedComma starts False and turns True after the first clause, so a separator goes
            ' only between clauses and never in front of the first.
            Dim bNeedComma As Boolean

            ' The masked enum value converts to Boolean here, and any nonzero result means the
            ' filter is on.
            If (mnFilterBy And enuSystemFilter.enuHitRate) Then
                sDesc = sDesc & TL("HR > %1", mfMinHitRate.ToString)
                bNeedComma = True
            End If
            If (mnFilterBy And enuSystemFilter.enuAPR) Then
                If bNeedComma Then sDesc = sDesc & ", "
                sDesc = sDesc & TL("APR > %1", mfMinAPR.ToString)
                bNeedComma = True
            End If
            If (mnFilterBy And enuSystemFilter.enuAvgPerTrade) Then
                If bNeedComma Then sDesc = sDesc & ", "
                sDesc = sDesc & TL("Avg Per Trade > %1", mfMinAvgPerTrade.ToString)
                bNeedComma = True
            End If
            If (mnFilterBy And enuSystemFilter.enuNumSignals) Then
                If bNeedComma Then sDesc = sDesc & ", "
                sDesc = sDesc & TL("Sig > %1", mnMinSignals.ToString)
                bNeedComma = True
            End If
            ' The cap is listed only when limiting is on; with hit rate filtering at 70 and a cap
            ' of 6 the second line reads HR > 70, Sys = 6.
            If mbLimitSystems Then
                If bNeedComma Then sDesc = sDesc & ", "
                sDesc = sDesc & TL("Sys = %1", mnMaxActive.ToString)
            End If
            Description = sDesc
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function
    Public Overrides Function LongDescription() As String
        Dim sNativeInfo As String = String.Empty
        Try
            LongDescription = "Ranks the systems by hit rate, APR or net profit, and filter " & _
                      "the systems based on minimum hit rate, APR or number of signals"
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function
    Public Overrides ReadOnly Property Symbol() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Symbol = ""
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property
    Public Overrides ReadOnly Property Timeframe() As Integer
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Timeframe = 0   'This block can work on all timeframes even if it only outputs signals on selected timeframes
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property
    ''' <summary>
    ''' These flags report that the block takes one input connection and produces no votes, tracks
    ''' or filters of its own; its work is reordering what the parent signals already hold.
    ''' </summary>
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
                HasVote = False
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
    ''' <summary>
    ''' Shorter overload for callers without a database; passing Nothing for both connections makes
    ''' the full overload read from the strategy path.
    ''' </summary>
    Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, _
                                      ByVal sProfilePath As String, _
                                      ByVal sResultsPath As String, _
                                      ByVal sStrategyPassWord As String)
        Dim sNativeInfo As String = String.Empty
        Try
            LoadSettings(sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, Nothing, Nothing)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub
    Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, _
                                      ByVal sProfilePath As String, _
                                      ByVal sResultsPath As String, _
                                      ByVal sStrategyPassWord As String, _
                                      ByVal oDB As DAO.Database, _
                                      ByVal oADOConn As OleDb.OleDbConnection)
        Dim sNativeInfo As String = String.Empty
        Try
            Dim oIni As CIni, sPath As String
            ' When a DAO database is given, its Name supplies the path used for the progress text
            ' and the CIni; otherwise the strategy path is used.
            If oDB Is Nothing Then sPath = sStrategyPath Else sPath = oDB.Name
            goProcess.ProcessMajor = TL("Loading: %1: %2", _
                                        Path.GetFileNameWithoutExtension(sPath), _
                                   msUniqueID)

            ' The CIni is opened on this block's own section, msUniqueID, with the strategy
            ' password, so each block instance in a strategy keeps separate settings.
            oIni = New OSUtility.CIni(sPath, msUniqueID, sStrategyPassWord, oDB)
            ApplySettings(oIni)
            ' The 1970 date is the fallback ApplySettings uses when no SettingsDate is stored,
            ' marking settings that were never stamped. They get the current time, which is
            ' written back at once, so later loads find a real date.
            If mdSettingsDate = New Date(1970, 1, 1) Then
                mdSettingsDate = Now
                oIni.SaveData("General", "SettingsDate", mdSettingsDate)
            End If
            oIni.Dispose()
            ' The in-memory settings now match the store, so the block stays clean until something
            ' edits them.
            mbDirty = False
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub
    ''' <summary>
    ''' Writes every setting into this block's section of the file at sPath.
    ''' </summary>
    Public Overrides Sub SaveSettings(ByVal sPath As String, ByVal bReSave As Boolean)
        Dim sNativeInfo As String = String.Empty
        Try
            Dim oIni As New CIni(sPath, msUniqueID)

            goProcess.ProcessMajor = TL("Saving: %1: %2", _
                                        Path.GetFileNameWithoutExtension(sPath), _
                                   msUniqueID)

            ' The date moves only when something changed since the last load or save, so saving
            ' unchanged settings keeps the old date that AnalyzePC hands to NeedToOptimize.
            If mbDirty Then mdSettingsDate = Now
            SaveINISettings(oIni)

            mbDirty = False
            oIni.Dispose()
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub
    ''' <summary>
    ''' Removes this block's stored settings by dropping the table named after msUniqueID from the
    ''' file at sPath, which is opened as a database with shared access; if the table does not
    ''' exist, nothing is dropped.
    ''' </summary>
    Public Overrides Sub DeleteSettings(ByVal sPath As String)
        Dim sNativeInfo As String = String.Empty
        Try
            Dim oDB As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sPath)

            oDB.Open()

            ' The inner Finally closes and disposes the connection even when the existence check
            ' or the drop throws; the outer Catch then logs that error.
            Try
                If oDB.TableExists(msUniqueID) Then
                    oDB.ExecuteNonQuery("DROP TABLE [" & msUniqueID & "]")
                End If
            Finally
                oDB.Close()
                oDB.Dispose()
            End Try
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub
    ''' <summary>
    ''' This entry point has no parameter callback, so it opens the dialog in plain edit mode
    ''' through EditSettingsEx; the block callback is not passed on.
    ''' </summary>
    Public Overrides Function EditSettings(ByVal sProfileName As String, _
                                           ByVal sStrategyPath As String, _
                                           ByVal delAddBlock As DelegateAddStrategyMakerBlock) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            EditSettings = EditSettingsEx(sProfileName, sStrategyPath, Nothing, Nothing)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function
    ''' <summary>
    ''' Shows the settings dialog and returns True only on OK. Without delAddParam, OK copies the
    ''' control's values back into the fields; with it, the control is wired to
    ''' AddStrategyFinderParameters instead and the fields are not read back from the form.
    ''' </summary>
    Public Overrides Function EditSettingsEx(ByVal sProfileName As String, _
                                             ByVal sPath As String, _
                                             ByVal delAddParam As DelegateAddStrategyFinderParameter, _
                                             ByVal delAddBlock As DelegateAddStrategyMakerBlock) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Dim fSettings As New frmBlockSystemRanking

            ' mdelAddParam is held only while the dialog is open and is cleared afterwards, so the
            ' callback is available just for this edit.
            mdelAddParam = delAddParam

            fSettings.BlockReadOnly = BlockReadOnly
            If delAddParam Is Nothing Then
                InitUI(fSettings.ctlBlockSystemRanking1, False, Nothing)
            Else
                InitUI(fSettings.ctlBlockSystemRanking1, False, AddressOf AddStrategyFinderParameters)
            End If
            If fSettings.ShowDialog() = DialogResult.OK Then
                If delAddParam Is Nothing Then GetValuesFromUI(fSettings.ctlBlockSystemRanking1)
                EditSettingsEx = True
            End If
            mdelAddParam = Nothing
            fSettings.Dispose()
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function
    ''' <summary>
    ''' Records the periods the block runs on as a SortedList keyed and valued by CPeriod and
    ''' ordered by a CPeriod comparer. The two arrays are paired by index and only their first
    ''' nNumPCs entries are read; a shorter array makes GetValue throw, and two periods the comparer
    ''' reports as equal make Add throw, which the Catch logs.
    ''' </summary>
    Public Overrides Sub SetTimeFrames(ByVal nNumPCs As Short, ByRef anPeriodicity() As EldeLin.enuPeriodicity, ByRef anCompression() As Short)
        Dim sNativeInfo As String = String.Empty
        Try
            Dim oPC As CPeriod, lPC As Integer

            mcolTimeframes = New SortedList(New OSUtility.CPeriod, nNumPCs)

            For lPC = 0 To nNumPCs - 1
                oPC = New OSUtility.CPeriod(anPeriodicity.GetValue(lPC), anCompression.GetValue(lPC))
                mcolTimeframes.Add(oPC, oPC)
            Next
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub
    ''' <summary>
    ''' Publishes the names and field types of the parameters a strategy finder may vary, and
    ''' SetParameters reads the same keys back. The thresholds are listed as strings and converted
    ''' to numbers there.
    ''' </summary>
    Public Overrides Sub GetParameterList(ByVal colList As System.Collections.SortedList)
        Dim sNativeInfo As String = String.Empty
        Try
            colList.Add("RateSystemsBy", enuFieldType.enuFieldTypeLong)

            colList.Add("MinHitRate", enuFieldType.enuFieldTypeString)
            colList.Add("MinAPR", enuFieldType.enuFieldTypeString)
            colList.Add("MinSignals", enuFieldType.enuFieldTypeString)
            colList.Add("MaxActiveSystem", enuFieldType.enuFieldTypeString)

            colList.Add("EnableMinHitRate", enuFieldType.enuFieldTypeBoolean)
            colList.Add("EnableMinAPR", enuFieldType.enuFieldTypeBoolean)
            colList.Add("EnableMinSignals", enuFieldType.enuFieldTypeBoolean)
            colList.Add("EnableMaxActiveSystem", enuFieldType.enuFieldTypeBoolean)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub
    ''' <summary>
    ''' Applies a parameter set and touches only keys present in colList, so absent keys keep their
    ''' current values.
    ''' </summary>
    Public Overrides Sub SetParameters(ByVal colList As System.Collections.SortedList, ByVal bResetTraining As Boolean)
        Dim sNativeInfo As String = String.Empty
        Try
            Dim bMinHitRate As Boolean, bMinAPR As Boolean, bMinSignals As Boolean

            If colList.Contains("RateSystemsBy") Then mnRateBy = CType(colList("RateSystemsBy"), enuSystemRate)

            If colList.Contains("MinHitRate") Then mfMinHitRate = CType(colList("MinHitRate"), Single)
            If colList.Contains("MinAPR") Then mfMinAPR = CType(colList("MinAPR"), Single)
            If colList.Contains("MinSignals") Then mnMinSignals = CType(colList("MinSignals"), Integer)

            If colList.Contains("MaxActiveSystem") Then mnMaxActive = CType(colList("MaxActiveSystem"), Integer)
            If colList.Contains("EnableMaxActiveSystem") Then mbLimitSystems = CType(colList("EnableMaxActiveSystem"), Boolean)

            ' Each filter flag starts from its current bit, so a missing Enable key leaves that
            ' filter as it was.
            bMinHitRate = CBool(mnFilterBy And enuSystemFilter.enuHitRate)
            bMinAPR = CBool(mnFilterBy And enuSystemFilter.enuAPR)
            bMinSignals = CBool(mnFilterBy And enuSystemFilter.enuNumSignals)

            If colList.Contains("EnableMinHitRate") Then bMinHitRate = CType(colList("EnableMinHitRate"), Boolean)
            If colList.Contains("EnableMinAPR") Then bMinAPR = CType(colList("EnableMinAPR"), Boolean)
            If colList.Contains("EnableMinSignals") Then bMinSignals = CType(colList("EnableMinSignals"), Boolean)

            ' mnFilterBy is rebuilt from these three flags alone, so after this call it can hold
            ' only the hit rate, APR and signal-count bits. For example, EnableMinAPR True with
            ' the other two False gives 2.
            mnFilterBy = CType(CInt(IIf(bMinHitRate, enuSystemFilter.enuHitRate, 0)) Or _
                               CInt(IIf(bMinAPR, enuSystemFilter.enuAPR, 0)) Or _
                               CInt(IIf(bMinSignals, enuSystemFilter.enuNumSignals, 0)), enuSystemFilter)

            ' The new date reaches NeedToOptimize on the next AnalyzePC, which lets it see that
            ' the parameters changed.
            mdSettingsDate = Now
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub
    ''' <summary>
    ''' Loads settings from another strategy's block into this one. With no asStrategy array, the
    ''' base strategy is read using the unique ID at nIndex of asBaseUniqueID; otherwise both the
    ''' strategy name and the unique ID come from index nIndex of the parallel arrays.
    ''' </summary>
    Public Overrides Sub SetBlocks(ByVal sBaseStrategy As String, ByVal asBaseUniqueID() As String, ByVal asStrategy() As String, ByVal asUniqueID() As String, ByVal nIndex As Integer, ByVal bSaveSettings As Boolean)
        Dim sNativeInfo As String = String.Empty
        Try
            Dim oIni As CIni, sPath As String, sStrat As String, sUniqueID As String

            If asStrategy Is Nothing Then
                sStrat = sBaseStrategy
                sUniqueID = asBaseUniqueID(nIndex)
            Else
                sStrat = asStrategy(nIndex)
                sUniqueID = asUniqueID(nIndex)
            End If

            ' Strategy files are found by name in the Strategies directory under the user
            ' application folder, with the .ots extension; the source file is opened with an empty
            ' password.
            sPath = OSUtility.modAppUtils.UserAppPath & "\Strategies\" & sStrat & ".ots"
            oIni = New OSUtility.CIni(sPath, sUniqueID, "", Nothing)
            ApplySettings(oIni)
            oIni.Dispose()
            ' When saving, the msUniqueID table in the base strategy file is dropped before
            ' SaveSettings writes the loaded values under that ID, so earlier stored rows for this
            ' block are removed first.
            If bSaveSettings Then
                sPath = OSUtility.modAppUtils.UserAppPath & "\Strategies\" & sBaseStrategy & ".ots"
                DeleteSettings(sPath)
                SaveSettings(sPath, True)
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub
    Public Overrides Sub Plot(ByVal sUniqueID As String, _
                              ByVal sName As String, _
                              ByVal oDP As EldeLin.CNSDPBase, _
                              ByVal nPeriodicity As EldeLin.enuPeriodicity, _
                              ByVal nCompression As Short, _
                              ByVal nStartRec As Integer, _
                              ByVal nNumRec As Integer, _
                              ByVal oSymbol As EldeLin.INSSymbol, _
                              ByVal oResult As EldeLin.CVotingResultBase, _
                              ByVal oSignals As EldeLin.CVotingSignalsBase, _
                              ByVal oPlot As EldeLin.CSystemPlotExBase, _
                              ByVal oDisplaySettings As EldeLin.INSDisplaySettings, _
                              ByRef tSettings As EldeLin.TypeAnalyzeSettings)
        Dim sNativeInfo As String = String.Empty
        Try
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub
    ''' <summary>
    ''' Button 1 with shift state 0 runs DoAssistant. Button 1 with shift state 1 opens the probe
    ''' dialog for the clicked record lRec, using the back-test end date from tSettings. Other
    ''' combinations do nothing.
    ''' </summary>
    Public Overrides Sub ClickVote(ByVal nButton As Short, _
                                   ByVal nShift As Short, _
                                   ByVal sStrategyID As String, _
                                   ByVal sBlockID As String, _
                                   ByVal oDP As EldeLin.CNSDPBase, _
                                   ByVal oResult As EldeLin.CVotingResultBase, _
                                   ByVal oSignals As EldeLin.CVotingSignalsBase, _
                                   ByRef tSettings As EldeLin.TypeAnalyzeSettings, _
                                   ByVal oSymbol As EldeLin.INSSymbol, _
                                   ByVal nPeriodicity As EldeLin.enuPeriodicity, _
                                   ByVal nCompression As Short, _
                                   ByVal lRec As Integer, _
                                   ByVal sStrategyPath As String)
        Dim sNativeInfo As String = String.Empty
        Try
            If nButton = 1 And nShift = 0 Then
                DoAssistant()
            ElseIf nButton = 1 And nShift = 1 Then
                DoVoteProbe(oSignals, tSettings.dBTEndDate, oDP, lRec)
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub
    ''' <summary>
    ''' Reacts to a track click only by showing a message box with the track type and name.
    ''' </summary>
    Public Overrides Sub ClickTrack(ByVal nButton As Short, _
                                    ByVal nShift As Short, _
                                    ByVal sUniqueID As String, _
                                    ByVal oDP As EldeLin.CNSDPBase, _
                                    ByVal oResult As EldeLin.CVotingResultBase, _
                                    ByVal oSignals As EldeLin.CVotingSignalsBase, _
                                    ByVal nPeriodicity As EldeLin.enuPeriodicity, _
                                    ByVal nCompression As Short, _
                                    ByRef tSettings As EldeLin.TypeAnalyzeSettings, _
                                    ByVal sName As String, _
                                    ByVal nType As EldeLin.enuTrackType)
        Dim sNativeInfo As String = String.Empty
        Try
            MsgBox("Click " & nType.ToString & ": " & sName)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub
    ''' <summary>
    ''' Only oSignals is used here; the score arrays and the result are left untouched, and a call
    ''' without signals returns at once.
    ''' </summary>
    Public Overrides Sub Analyze(ByVal oDP As EldeLin.CNSDPBase, _
                                 ByVal nPeriodicity As EldeLin.enuPeriodicity, _
                                 ByVal nCompression As Short, _
                                 ByVal lStartRec As Integer, _
                                 ByVal lNumRec As Integer, _
                                 ByVal bOptimize As Boolean, _
                                 ByRef tSettings As EldeLin.TypeAnalyzeSettings, _
                                 ByVal oSymbol As EldeLin.INSSymbol, _
                                 ByVal oResult As EldeLin.CVotingResultBase, _
                                 ByRef oSignals As EldeLin.CVotingSignalsBase, _
                                 ByRef anScoreLong() As Short, _
                                 ByRef anScoreShort() As Short)
        Dim sNativeInfo As String = String.Empty
        Try
            If oSignals Is Nothing Then Exit Sub

            AnalyzePC(oSignals, nPeriodicity, nCompression, tSettings)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub
    ''' <summary>
    ''' Reports that there is nothing to optimize only when both ranking and filtering are off. The
    ''' comparisons bind tighter than And, so this is a plain Boolean conjunction.
    ''' </summary>
    Public Overrides Function NoOptimization() As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            NoOptimization = mnRateBy = enuSystemRate.enuNone And mnFilterBy = enuSystemFilter.enuNone
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function
    ''' <summary>
    ''' Copies the current settings into the control; bStrategyVoting is passed through as given,
    ''' and the call in EditSettingsEx passes False.
    ''' </summary>
    Friend Sub InitUI(ByVal oCtl As ctlBlockSystemRanking, ByVal bStrategyVoting As Boolean, ByVal delAddParam As DelegateAddStrategyFinderParameter)
        oCtl.Initialize(bStrategyVoting, mnRateBy, mnFilterBy, mfMinHitRate, mfMinAPR, mnMinSignals, mbLimitSystems, mnMaxActive, delAddParam)
    End Sub
    ''' <summary>
    ''' Reads the control back into the fields and flags the block dirty only when something
    ''' changed. oIni2 snapshots the settings before the read and oIni1 after it, and a nonzero
    ''' CompareTo result means they differ. mbDirty is combined with Or, so an earlier unsaved
    ''' change is not cleared.
    ''' </summary>
    Friend Sub GetValuesFromUI(ByVal oCtl As ctlBlockSystemRanking)
        Dim oIni1 As New CIni
        Dim oIni2 As New CIni

        SaveINISettings(oIni2)
        oCtl.GetValues(mnRateBy, mnFilterBy, mfMinHitRate, mfMinAPR, mnMinSignals, mbLimitSystems, mnMaxActive)
        SaveINISettings(oIni1)
        mbDirty = mbDirty Or CBool(oIni1.CompareTo(oIni2))
    End Sub
    ''' <summary>
    ''' One ranking entry, for a whole system or for one of its tracks, holding the statistics
    ''' AnalyzePC copies in. The same structure also serves as the SortedList comparer. Compare
    ''' reads only the comparer instance's mnRateBy, and the entry instances leave that field at its
    ''' zero default.
    ''' </summary>
    Private Structure TypeSortSignals
        Implements IComparer

        Public mnRateBy As enuSystemRate
        Public sName As String
        ''' <summary>
        ''' True for a track entry, which AnalyzePC writes back by name through UpdateTrackIndex
        ''' rather than by placing a child signals object.
        ''' </summary>
        Public bSysTrack As Boolean
        Public oSignals As CVotingSignalsBase
        Public bPassed As Boolean
        ''' <summary>
        ''' A forced track stays active in the write-back even when it fails the filter or falls
        ''' beyond the cap.
        ''' </summary>
        Public bForced As Boolean
        Public nNumSignals As Integer
        Public fAPR As Single
        Public fNet As Single
        Public fAvgPerTrade As Single
        Public nHitRate As Integer
        ''' <summary>
        ''' The signal rate breaks ties when the chosen measure is equal.
        ''' </summary>
        Public fSigRate As Single

        Public Sub New(ByVal nRateBy As enuSystemRate)
            mnRateBy = nRateBy
        End Sub
        ''' <summary>
        ''' This never returns 0: when both the metric and the signal rate are equal (with no rating,
        ''' the names), x is placed after y. SortedList therefore treats no two entries as equal keys,
        ''' and entries with identical statistics or names can all be added.
        ''' </summary>
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Dim tx As TypeSortSignals, ty As TypeSortSignals

            If Not TypeOf x Is TypeSortSignals Or Not TypeOf y Is TypeSortSignals Then
                Throw New ArgumentException("Invalid object type (!=TypeSortSignals).", x.ToString & "; " & y.ToString)
            End If

            tx = CType(x, TypeSortSignals)
            ty = CType(y, TypeSortSignals)

            ' Passing entries always sort ahead of failing ones, whatever their measure; the
            ' rating below orders entries only within the same pass state.
            If tx.bPassed And Not ty.bPassed Then
                Return -1
            ElseIf ty.bPassed And Not tx.bPassed Then
                Return 1
            End If

            ' Higher values sort first. For example, with APR 25 against 18 the method returns -1
            ' and x comes first; at an equal APR of 20 the larger signal rate leads, and if that
            ' is also equal x goes after y.
            Select Case mnRateBy
                Case enuSystemRate.enuNone
                    ' With no rating measure, entries are ordered by name ignoring case, and equal
                    ' names return 1 rather than 0.
                    Dim nCmp As Integer = String.Compare(tx.sName, ty.sName, True)
                    If nCmp = 0 Then Return 1
                    Return nCmp
                Case enuSystemRate.enuAPR
                    'Just in case apr value the same we look at signals
                    If tx.fAPR > ty.fAPR Then
                        Return -1
                    ElseIf tx.fAPR < ty.fAPR Then
                        Return 1
                    ElseIf tx.fSigRate > ty.fSigRate Then
                        Return -1
                    Else
                        Return 1
                    End If
                Case enuSystemRate.enuNetProfit
                    'Just in case net value the same we look at signals
                    If tx.fNet > ty.fNet Then
                        Return -1
                    ElseIf tx.fNet < ty.fNet Then
                        Return 1
                    ElseIf tx.fSigRate > ty.fSigRate Then
                        Return -1
                    Else
                        Return 1
                    End If
                Case enuSystemRate.enuHitRate
                    'Just in case hit rate value the same we look at signals
                    If tx.nHitRate > ty.nHitRate Then
                        Return -1
                    ElseIf tx.nHitRate < ty.nHitRate Then
                        Return 1
                    ElseIf tx.fSigRate > ty.fSigRate Then
                        Return -1
                    Else
                        Return 1
                    End If
                Case enuSystemRate.enuAvgPerTrade
                    'Just in case avg per trade value the same we look at signals
                    If tx.fAvgPerTrade > ty.fAvgPerTrade Then
                        Return -1
                    ElseIf tx.fAvgPerTrade < ty.fAvgPerTrade Then
                        Return 1
                    ElseIf tx.fSigRate > ty.fSigRate Then
                        Return -1
                    Else
                        Return 1
                    End If
                ' Any other rating value throws, and the exception leaves SortedList.Add and
                ' AnalyzePC and reaches the handler in Analyze.
                Case Else
                    Throw New Exception("Invalid signals's rating method: " & mnRateBy.ToString)
            End Select
        End Function
    End Structure

    ''' <summary>
    ''' Ranks and flags the child signals of oSignals for one periodicity and compression. Each
    ''' child becomes one entry, or one entry per track when it has tracks, and all entries go into
    ''' a SortedList ordered by the comparer. The sorted entries are then written back in order: the
    ''' first lMaxSystems keep their pass flags and the rest get reduced flags.
    ''' </summary>
    Private Sub AnalyzePC(ByVal oSignals As EldeLin.CVotingSignalsBase, _
                          ByVal nPeriodicity As EldeLin.enuPeriodicity, _
                          ByVal nCompression As Short, _
                          ByRef tSettings As EldeLin.TypeAnalyzeSettings)
        Dim oChildSignals As CVotingSignalsBase, tSortSignals As TypeSortSignals, lSig As Integer
        Dim lTrack As Integer, lMaxSystems As Integer, alOrder As SortedList, tStats As EldeLin.TypeSysStats
        Dim tBTStats As EldeLin.TSTATS

        ' With no children there is nothing to rank, and TickCount is left unchanged.
        If oSignals.NumChildSignals = 0 Then Exit Sub

        'Determine if we need to run optimization
        If NeedToOptimize(tSettings, mdSettingsDate, tSettings.bForceFullOptimization) Then tSettings.bOptimized = True

        'Rate systems and sort them
        alOrder = New SortedList(New TypeSortSignals(mnRateBy), 64)

        ' Each pass resets tSortSignals to Nothing, which clears every field of the reused
        ' structure so no statistic from the previous entry leaks into the next.
        For lSig = 0 To oSignals.NumChildSignals - 1
            oChildSignals = oSignals.ChildSignals(lSig)

            If oChildSignals.HasVote Then
                ' The signal is a system
                tSortSignals = Nothing
                tSortSignals.sName = oChildSignals.UniqueID
                tSortSignals.oSignals = oChildSignals
                tSortSignals.bSysTrack = False

                ' The voted-signal count only decides whether statistics exist; when they do, it
                ' is replaced by the long plus short count from the back-test statistics.
                tSortSignals.nNumSignals = oChildSignals.NumVotedSignals(nPeriodicity, nCompression)
                If tSortSignals.nNumSignals > 0 Then
                    oChildSignals.VotedStatistics(nPeriodicity, nCompression, tBTStats)

                    tSortSignals.fAPR = tBTStats.btapr
                    tSortSignals.fNet = tBTStats.btnp
                    tSortSignals.fAvgPerTrade = tBTStats.fBTAvgPerTrade
                    tSortSignals.nHitRate = tBTStats.bthr
                    tSortSignals.fSigRate = tBTStats.btsr
                    tSortSignals.nNumSignals = tBTStats.btnl + tBTStats.btns
                    tSortSignals.bPassed = CheckFilter(tSortSignals)
                Else
                    ' A system with no voted signals passes only when no filter is active. Its
                    ' measures stay zero, so it ranks on zero values among the other entries with
                    ' the same pass state.
                    tSortSignals.bPassed = mnFilterBy = enuSystemFilter.enuNone
                End If

                ' Key and value are the same structure, so GetByIndex later returns each whole
                ' entry in ranked order.
                alOrder.Add(tSortSignals, tSortSignals)

            ElseIf oChildSignals.HasTracks Then
                ' Loop through the tracks
                For lTrack = 0 To oChildSignals.NumTracks(nPeriodicity, nCompression) - 1
                    tSortSignals = Nothing
                    tSortSignals.bSysTrack = True
                    ' The name and forced flag used later are the values these fields hold after
                    ' TrackSignals returns. The pass flag is decided afterwards by CheckFilter, or
                    ' set False when the track has no signals.
                    tSortSignals.nNumSignals = oChildSignals.TrackSignals(nPeriodicity, nCompression, lTrack, tSortSignals.sName, tSortSignals.bPassed, tSortSignals.bForced, 0, 0, Nothing, Nothing, Nothing, 0)

                    If tSortSignals.nNumSignals > 0 Then
                        oChildSignals.TrackStatistics(nPeriodicity, nCompression, lTrack, tSettings.dBTEndDate, tStats)
                        tSortSignals.fAPR = tStats.fAPR
                        tSortSignals.fNet = tStats.fNet
                        tSortSignals.fAvgPerTrade = tStats.fAvgPerTrade
                        tSortSignals.nHitRate = tStats.nHitRate
                        tSortSignals.fSigRate = tStats.nSigRate
                        tSortSignals.nNumSignals = tStats.nl + tStats.ns
                        tSortSignals.bPassed = CheckFilter(tSortSignals)
                    Else
                        ' A track with no signals fails whatever the filter setting, unlike a
                        ' system with none; it can still stay active through bForced.
                        tSortSignals.bPassed = False
                    End If

                    alOrder.Add(tSortSignals, tSortSignals)
                Next
            Else
                'We may have a 'remove systems with no votes of which this system was not rated - in this case, we simply remove the entry from the list
                tSortSignals = Nothing
                ' This entry keeps the child in the list with zero signals and a fail flag, so it
                ' sorts among the failing entries and is written back as not passed.
                tSortSignals.oSignals = oChildSignals
                tSortSignals.bSysTrack = False
                tSortSignals.nNumSignals = 0
                tSortSignals.bPassed = False

                alOrder.Add(tSortSignals, tSortSignals)
            End If
        Next

        ' Every child adds at least one entry except a track child with no tracks, so the list is
        ' empty only when all children are of that kind, and then nothing is written back.
        If alOrder.Count = 0 Then Exit Sub

        ' For example, with ten entries and a cap of 6, lMaxSystems is 6; with a cap of 15 it is
        ' 10. Without the cap every entry keeps its own pass flag.
        If mbLimitSystems Then
            lMaxSystems = System.Math.Min(mnMaxActive, alOrder.Count)
        Else
            lMaxSystems = alOrder.Count
        End If

        ' Apply the rating order to the systems
        For lSig = 0 To lMaxSystems - 1
            ' System entries are stored into the parent child slot that matches their rank, so
            ' ChildSignals ends up in ranked order; tracks are renumbered by name instead and
            ' marked active when they passed or are forced.
            tSortSignals = CType(alOrder.GetByIndex(lSig), TypeSortSignals)
            If tSortSignals.bSysTrack Then
                oSignals.UpdateTrackIndex(nPeriodicity, nCompression, tSortSignals.sName, lSig, tSortSignals.bPassed Or tSortSignals.bForced, tSortSignals.bForced)
            Else
                oSignals.ChildSignals(lSig) = tSortSignals.oSignals
                oSignals.ChildSignals(lSig).VotedPassed = tSortSignals.bPassed
            End If
        Next

        ' After the first loop lSig equals lMaxSystems (0 when that is 0), so this loop continues
        ' from the first entry beyond the cap. These entries lose their pass flag: tracks stay
        ' active only when forced, and systems are marked not passed.
        For lSig = lSig To alOrder.Count - 1
            tSortSignals = CType(alOrder.GetByIndex(lSig), TypeSortSignals)
            If tSortSignals.bSysTrack Then
                oSignals.UpdateTrackIndex(nPeriodicity, nCompression, tSortSignals.sName, lSig, tSortSignals.bForced, tSortSignals.bForced)
            Else
                oSignals.ChildSignals(lSig) = tSortSignals.oSignals
                oSignals.ChildSignals(lSig).VotedPassed = False
            End If
        Next

        ' Counts one more ranking pass for this timeframe on the parent signals.
        oSignals.TickCount(nPeriodicity, nCompression) = oSignals.TickCount(nPeriodicity, nCompression) + 1
    End Sub
    ''' <summary>
    ''' Returns False on the first enabled minimum the entry falls short of, and True otherwise. A
    ''' disabled bit skips its test, so with no filter bits every entry passes. For example, with
    ''' hit rate and signal filters at 70 and 2, an entry with a hit rate of 70 and 2 signals
    ''' passes, while one with 69 fails.
    ''' </summary>
    Private Function CheckFilter(ByVal tSignals As TypeSortSignals) As Boolean
        If mnFilterBy And enuSystemFilter.enuAPR Then
            If tSignals.fAPR < mfMinAPR Then Return False
        End If
        If mnFilterBy And enuSystemFilter.enuHitRate Then
            If tSignals.nHitRate < mfMinHitRate Then Return False
        End If
        If mnFilterBy And enuSystemFilter.enuAvgPerTrade Then
            If tSignals.fAvgPerTrade < mfMinAvgPerTrade Then Return False
        End If
        If mnFilterBy And enuSystemFilter.enuNumSignals Then
            If tSignals.nNumSignals < mnMinSignals Then Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Writes every setting under the General section, with the enums stored as integers and
    ''' including the average-per-trade minimum and the settings date. ApplySettings reads the same
    ''' keys, and GetObjectData and GetValuesFromUI reuse this method to take snapshots.
    ''' </summary>
    Friend Sub SaveINISettings(ByVal oIni As CIni)
        oIni.SaveData("General", "RateSystemsBy", CInt(mnRateBy))
        oIni.SaveData("General", "FilterSystemsBy", CInt(mnFilterBy))
        oIni.SaveData("General", "MinHitRate", mfMinHitRate)
        oIni.SaveData("General", "MinAPR", mfMinAPR)
        oIni.SaveData("General", "MinAvgPerTrade", mfMinAvgPerTrade)
        oIni.SaveData("General", "MinSignals", mnMinSignals)
        oIni.SaveData("General", "LimitSystems", mbLimitSystems)
        oIni.SaveData("General", "MaxActive", mnMaxActive)

        oIni.SaveData("General", "SettingsDate", mdSettingsDate)
    End Sub
    ''' <summary>
    ''' Reads each setting with a fallback. The rating, filter bits and limit switch fall back to
    ''' the Default fields, the thresholds to 70, 20, 5 and 2, and the cap to 6. A store without
    ''' SettingsDate yields the 1970 date that LoadSettings treats as never stamped.
    ''' </summary>
    Private Sub ApplySettings(ByVal oIni As CIni)

        mnRateBy = CType(oIni.LoadData("General", "RateSystemsBy", CInt(mnDefaultRateBy)), enuSystemRate)
        mnFilterBy = CType(oIni.LoadData("General", "FilterSystemsBy", CInt(mnDefaultFilterBy)), enuSystemFilter)
        mfMinHitRate = oIni.LoadData("General", "MinHitRate", 70.0!)
        mfMinAPR = oIni.LoadData("General", "MinAPR", 20.0!)
        mfMinAvgPerTrade = oIni.LoadData("General", "MinAvgPerTrade", 5.0!)
        mnMinSignals = oIni.LoadData("General", "MinSignals", CShort(2))
        mbLimitSystems = oIni.LoadData("General", "LimitSystems", mbDefaultLimitSystems)
        mnMaxActive = oIni.LoadData("General", "MaxActive", CShort(6))

        mdSettingsDate = oIni.LoadData("General", "SettingsDate", New Date(1970, 1, 1))

    End Sub
    Private Sub DoAssistant()
    End Sub
    ''' <summary>
    ''' Opens the probe dialog for record nRec, passing each enabled threshold as text and an empty
    ''' string for each disabled one. For example, with only the hit rate filter on at 70 and no
    ''' cap, the dialog receives 70 followed by three empty strings.
    ''' </summary>
    Private Sub DoVoteProbe(ByVal oSignals As CVotingSignalsBase, ByVal dBTEndDate As Date, ByVal oDP As CNSDPBase, ByVal nRec As Integer)
        Dim sMinHitRate As String = "", sMinAPR As String = ""
        Dim sMinNumSignals As String = "", sMaxSystems As String = ""

        ' Records outside the range 0 to NumRec - 1 are ignored and no dialog opens.
        If nRec > oDP.NumRec - 1 Or nRec < 0 Then Exit Sub

        If mnFilterBy And enuSystemFilter.enuHitRate Then sMinHitRate = mfMinHitRate.ToString
        If mnFilterBy And enuSystemFilter.enuAPR Then sMinAPR = mfMinAPR.ToString
        If mnFilterBy And enuSystemFilter.enuNumSignals Then sMinNumSignals = mnMinSignals.ToString
        If mbLimitSystems Then sMaxSystems = mnMaxActive.ToString

        Dim fProbe As frmBlockSystemRankingProbe = New frmBlockSystemRankingProbe(oSignals, dBTEndDate, oDP, nRec, _
                            sMinHitRate, sMinAPR, sMinNumSignals, sMaxSystems)
        ' ShowDialog blocks until the probe is closed, and the form is disposed after that.
        fProbe.ShowDialog()
        fProbe.Dispose()
    End Sub
End Class
