' Combines the signals of connected sources into one vote line per periodicity and compression.
' Analyze hands the signals object to Vote, which uses AddSignalsToVote to spread each source
' signal over a tolerance window into per-record long, short and exit tallies. GenerateSignal then
' picks a signal for each record by the vote method, and ResolveConflict decides whether it is
' kept; kept signals go back through SetVoteLine. Settings travel through CIni objects:
' ApplySettings reads them and SaveINISettings writes them, and the load, save, serialization,
' parameter and dialog paths all route through these two. The sign masks set by
' IgnoreReinforcedSignals are shared by the tally and best-score code, so each constructor assigns
' that property before any vote.
Imports OSUtility.CTrackIdentifiers
Imports System.Windows.Forms
Imports EldeLin.CStrategyBlockBase
Imports EldeLin
Imports OSUtility
Imports OSVotingEngine.ctlBlockVotingProbe
Imports System.Runtime.Serialization
Imports System.Security.Permissions
Imports System.Runtime.InteropServices

<Serializable()> _
Partial Public Class CBlockVoting
    Inherits EldeLin.CStrategyBlockBase
    Implements System.Runtime.Serialization.ISerializable

    ''' <summary>
    ''' Vote rules that GenerateSignal switches on. They are saved as plain integers under
    ''' "FilterMethod" and cast back on load, so the numeric order must stay fixed for stored
    ''' strategies to read back the same method.
    ''' </summary>
    Friend Enum enuVoteMethod As Integer
        enuAny = 0
        enuPercent
        enuAll
        enuBestRank
        enuBestScore
        enuAnyExtended
    End Enum

    ''' <summary>
    ''' One entry per source that contributed at least one signal. anRec is searched with
    ''' Array.BinarySearch, so it must be in ascending record order, and nNumSig counts the valid
    ''' entries. anLongScore and anShortScore are indexed by record number, not by signal index.
    ''' They stay Nothing for track sources. aoAIInfo is filled only when SignalsSources is False.
    ''' </summary>
    Friend Structure TypeVoteData
        Public anSig() As Integer
        Public anRec() As Integer
        Public nNumSig As Integer
        Public atPatternInfo() As EldeLin.TypePatternSystemInfo
        Public anLongScore() As Short
        Public anShortScore() As Short
        Public sSource As String
        Public sBlock As String
        Public nNumAIInfo As Integer
        Public aoAIInfo() As CAIProbe
    End Structure

    ''' <summary>
    ''' enuIgnore keeps every generated signal. enuNoSignal needs the winning side to hold every
    ''' vote on the record. enuPercent needs its share to reach the conflict percent. Like the vote
    ''' method, the value is stored as an integer.
    ''' </summary>
    Friend Enum enuConflictResolution As Integer
        enuIgnore = 0
        enuNoSignal
        enuPercent
    End Enum

    ''' <summary>
    ''' Number of extra records a signal keeps voting after its own record. With 2, a signal on
    ''' record 10 votes on records 10, 11 and 12 unless a later signal cuts the window short.
    ''' </summary>
    Private mnTolerance As Integer
    Private mnVoteMethod As enuVoteMethod
    ''' <summary>
    ''' Fraction in the range 0 to 1, not a percentage. The default 0.6 shows as "60" in
    ''' Description, which multiplies it by 100.
    ''' </summary>
    Private mfVotePct As Single
    Private mnConflictResolution As enuConflictResolution
    ''' <summary>
    ''' Fraction the winning side must reach under enuPercent conflict resolution. The default is
    ''' 0.7.
    ''' </summary>
    Private mfConflictPct As Single
    ''' <summary>
    ''' When True, source IDs are collected per record and AI probe info is skipped. When False,
    ''' Vote allocates per-record CAIProbe arrays and fills them from each source.
    ''' </summary>
    Private mbSignalsSources As Boolean
    Private mbIgnoreReinforcedSignals As Boolean

    ''' <summary>
    ''' Set only by the IgnoreReinforcedSignals setter. The long and short masks choose which tally
    ''' a signal value feeds, and the stop mask ends a signal's tolerance window early.
    ''' FindBestScoreSignal reuses the long and short masks.
    ''' </summary>
    Private mnLongSigMask, mnShortSigMask, mnStopSigMask As Integer

#Region " Enter Section when using helper routines "

    ''' <summary>
    ''' A new block starts with the settings LoadSettings gives when nothing is stored: any vote,
    ''' 60 percent, conflicts ignored (70 percent), tolerance 0, reinforced signals counted.
    ''' </summary>
    Public Sub New()
        ' The property is assigned rather than the field because the setter fills the three sign
        ' masks; left at 0, no signal would ever count as long or short.
        ApplySettings(New OSUtility.CIni)
        IgnoreReinforcedSignals = False
        ' A new block counts as changed, so the first SaveSettings stamps a fresh SettingsDate.
        mbDirty = True
    End Sub

    ''' <summary>
    ''' Me.New first sets defaults and masks, then the stored CIni overrides the vote settings. The
    ''' "oIni" key must match the one GetObjectData writes. The settings date is reset to now
    ''' afterwards, replacing any date that was read back.
    ''' </summary>
    Protected Sub New(ByVal oData As SerializationInfo, ByVal oContext As StreamingContext)
        Me.New()

        Dim oIni As CIni = CType(oData.GetValue("oIni", GetType(CIni)), CIni)
        ApplySettings(oIni)

        IgnoreReinforcedSignals = False
        mbDirty = True
        mdSettingsDate = Now
    End Sub

    ''' <summary>
    ''' Serializes only what SaveINISettings writes, by storing a filled CIni under "oIni".
    ''' SignalsSources and IgnoreReinforcedSignals are not stored, so a deserialized block gets the
    ''' setter's False masks and the field default for SignalsSources.
    ''' </summary>
    <SecurityPermission(SecurityAction.Demand, SerializationFormatter:=True)> _
    Protected Sub GetObjectData(ByVal oData As SerializationInfo, ByVal oContext As StreamingContext)
        Dim oIni As OSUtility.CIni = New OSUtility.CIni
        SaveINISettings(oIni)
        oData.AddValue("oIni", oIni, GetType(CIni))
    End Sub

    ''' <summary>
    ''' Explicit interface implementation that forwards to the protected GetObjectData, so both
    ''' entry points serialize the same way.
    ''' </summary>
    Private Sub ISerializable_GetObjectData(ByVal oData As SerializationInfo, ByVal oContext As StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
        Me.GetObjectData(oData, oContext)
    End Sub

#End Region

    ''' <summary>
    ''' Not range-checked. A negative tolerance makes every signal's stop record fall before its own
    ''' record, so such a signal adds no votes.
    ''' </summary>
    Friend Property Tolerance() As Integer
        Get
            Return mnTolerance
        End Get
        Set(ByVal Value As Integer)
            mnTolerance = Value
        End Set
    End Property

    Friend Property VoteMethod() As CBlockVoting.enuVoteMethod
        Get
            Return mnVoteMethod
        End Get
        Set(ByVal Value As CBlockVoting.enuVoteMethod)
            mnVoteMethod = Value
        End Set
    End Property

    ''' <summary>
    ''' Must be set before Vote runs, because Vote decides from this flag whether to allocate the AI
    ''' probe arrays and AddSignalsToVote decides whether to query AI info.
    ''' </summary>
    Friend Property SignalsSources() As Boolean
        Get
            Return mbSignalsSources
        End Get
        Set(ByVal Value As Boolean)
            mbSignalsSources = Value
        End Set
    End Property

    ''' <summary>
    ''' Each mask used when ignoring is contained in its counterpart for the other case, so ignoring
    ''' makes fewer signal values count as long, short or stop. Both branches always set all three
    ''' masks together.
    ''' </summary>
    Friend Property IgnoreReinforcedSignals() As Boolean
        Get
            Return mbIgnoreReinforcedSignals
        End Get
        Set(ByVal Value As Boolean)
            mbIgnoreReinforcedSignals = Value
            If mbIgnoreReinforcedSignals Then
                mnLongSigMask = 4097
                mnShortSigMask = 8194
                mnStopSigMask = 7
            Else
                mnLongSigMask = 4609
                mnShortSigMask = 9218
                mnStopSigMask = 1543
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns a fixed label. In this and the following members, the When filter lets
    ''' FilterNativeException decide whether to catch and fill sSource with native details; a caught
    ''' exception is logged and the member returns its default value, and an uncaught one
    ''' propagates.
    ''' </summary>
    Public Overrides Function Name() As String
        Dim sSource As String = String.Empty
        Try
            Name = "Voting"

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)

        End Try
    End Function

    ''' <summary>
    ''' Builds two lines: the vote method, then the conflict rule, both translated through TL.
    ''' Fractions are shown times 100, so a VotePct of 0.6 gives "60". enuAnyExtended and unknown
    ''' methods leave the first line empty. An unknown conflict value adds nothing after the
    ''' newline.
    ''' </summary>
    Public Overrides Function Description() As String
        Dim sSource As String = String.Empty
        Dim sDesc As String
        Dim sAux As String
        Try
            Select Case mnVoteMethod
                Case enuVoteMethod.enuBestScore
                    sAux = TL("Best Score")
                Case enuVoteMethod.enuBestRank
                    sAux = TL("Best Rank")
                Case enuVoteMethod.enuAll
                    sAux = TL("All")
                Case enuVoteMethod.enuAny
                    sAux = TL("Any")
                Case enuVoteMethod.enuPercent
                    sAux = TL("%1 Percent", (mfVotePct * 100).ToString())
                Case enuVoteMethod.enuAnyExtended
                    sAux = ""
                Case Else
                    sAux = ""
            End Select
            sDesc = sAux + vbNewLine
            Select Case mnConflictResolution
                Case enuConflictResolution.enuNoSignal
                    sDesc = sDesc + TL("Conflict No Signal")
                Case enuConflictResolution.enuPercent
                    sDesc = sDesc + TL("Conflict <= %1", (mfConflictPct * 100).ToString())
                Case enuConflictResolution.enuIgnore
                    sDesc = sDesc + TL("Ignore Conflict")
            End Select
            Description = sDesc

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)

        End Try
    End Function

    ''' <summary>
    ''' Fixed text, not passed through TL, unlike Description.
    ''' </summary>
    Public Overrides Function LongDescription() As String
        Dim sSource As String = String.Empty
        Try
            LongDescription = ("Vote arrays of signals and generates a voteline")

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)

        End Try
    End Function

    ''' <summary>
    ''' No symbol or timeframe of its own, so these return an empty string and 0.
    ''' </summary>
    Public Overrides ReadOnly Property Symbol() As String
        Get
            Dim sSource As String = String.Empty
            Try
                Symbol = ""

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)

            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property Timeframe() As Integer
        Get
            Dim sSource As String = String.Empty
            Try
                Timeframe = 0

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)

            End Try
        End Get
    End Property

    ''' <summary>
    ''' True lets several sources be wired into one voting block, which Vote relies on to tally more
    ''' than one source.
    ''' </summary>
    Public Overrides ReadOnly Property AcceptsMultipleConnections() As Boolean
        Get
            Dim sSource As String = String.Empty
            Try
                AcceptsMultipleConnections = True

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)

            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property HasTracks() As Boolean
        Get
            Dim sSource As String = String.Empty
            Try
                HasTracks = False

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)

            End Try
        End Get
    End Property

    ''' <summary>
    ''' Reports that this block produces a vote line. The tracks and filters flags below are False.
    ''' </summary>
    Public Overrides ReadOnly Property HasVote() As Boolean
        Get
            Dim sSource As String = String.Empty
            Try
                HasVote = True

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)

            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property HasFilters() As Boolean
        Get
            Dim sSource As String = String.Empty
            Try
                HasFilters = False

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)

            End Try
        End Get
    End Property

    ''' <summary>
    ''' Forwards with no database or OLE DB connection, so the settings are read from the strategy
    ''' path alone.
    ''' </summary>
    Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String)
        Dim sSource As String = String.Empty
        Try
            LoadSettings(sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, Nothing, Nothing)

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)

        End Try
    End Sub

    Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String, ByVal oDB As dao.Database, ByVal oADOConn As System.Data.OleDb.OleDbConnection)
        '***********************************************************************************
        'Loads block settings from a strategy into this instance of the block
        'This is called when:
        '   in StrategyMaker: Optimize settings
        '   in StrategyFinder: LoadBlock with each trial of a strategy
        '
        '   sStrategyPath - path to the .ots file
        '***********************************************************************************
        Dim sSource As String = String.Empty

        Try
            ' Progress text shows the strategy file name and this block's ID.
            goProcess.ProcessMajor = TL("Loading: %1: %2", IO.Path.GetFileNameWithoutExtension(sStrategyPath), msUniqueID)
            ' When an open DAO database is given, its Name replaces the path so CIni reads from
            ' that database.
            If Not oDB Is Nothing Then sStrategyPath = oDB.Name

            ' Settings live under msUniqueID, so each block instance in a strategy keeps its own
            ' values.
            Dim oIni As New CIni(sStrategyPath, msUniqueID, sStrategyPassWord, oDB)
            Try
                ApplySettings(oIni)
                ' The 1/1/1970 value is the fallback ApplySettings uses when no SettingsDate is
                ' stored, so this catches settings that never had a date, stamps them now and
                ' writes the date back at once.
                If mdSettingsDate = #1/1/1970# Then
                    mdSettingsDate = Now
                    oIni.SaveData("General", "SettingsDate", mdSettingsDate)
                End If
            Finally
                ' Disposed in Finally so the store is released even if ApplySettings throws.
                oIni.Dispose()
            End Try
            ' Freshly loaded values match storage, so the block is clean. An exception before this
            ' point leaves mbDirty unchanged.
            mbDirty = False

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)

        End Try
    End Sub

    Public Overrides Sub SaveSettings(ByVal sPath As String, ByVal bReSave As Boolean)
        '***********************************************************************************
        'Saves settings for a strategy to disk
        'This is called when:
        '   in StrategyFinder: SaveSettings for book strategy creation at end of run 
        '   sPath - path to the .ots file
        '***********************************************************************************
        Dim sSource As String = String.Empty
        Try
            Dim oIni As OSUtility.CIni
            ' Opens the section for this block's ID in the strategy file.
            oIni = New OSUtility.CIni(sPath, msUniqueID)

            goProcess.ProcessMajor = TL("Saving: %1: %2", IO.Path.GetFileNameWithoutExtension(sPath), msUniqueID)

            'set SettingsDate to current date and time if custom settings changed
            If mbDirty Then
                mdSettingsDate = Now
            End If
            ' SettingsDate is written together with the vote settings, so a date set just above
            ' reaches the file in the same call.
            SaveINISettings(oIni)
            ' The block now matches what was written.
            mbDirty = False

            oIni.Dispose()

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)

        End Try
    End Sub

    Public Overrides Sub DeleteSettings(ByVal sPath As String)
        '***********************************************************************************
        'Deletes all custom setting data for this strategy from the .ots file
        '   sPath - path to strategy file
        '***********************************************************************************
        Dim sSource As String = String.Empty
        Try

            ' Jet OLE DB 4.0 connection to the strategy file itself, which holds one table per
            ' block ID.
            Dim oADO As New OSUtility.CADOConnection(("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" + sPath))
            Try
                oADO.Open()
                ' The table is dropped only if it exists, so deleting settings for a block that
                ' never saved is not an error.
                If oADO.TableExists(msUniqueID) Then
                    ' The ID is bracketed, and any ] inside it is doubled, so the whole name is
                    ' read as one table identifier.
                    oADO.ExecuteNonQuery("DROP TABLE [" & Replace(msUniqueID, "]", "]]") & "]")
                End If
                oADO.Close()
            Finally
                oADO.Dispose()
            End Try
            oADO = Nothing

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)

        End Try
    End Sub

    Public Overrides Function EditSettings(ByVal sProfileName As String, ByVal sStrategyPath As String, ByVal delAddBlock As DelegateAddStrategyMakerBlock) As Boolean
        Dim sSource As String = String.Empty
        Try
            ' delAddBlock is not passed on; the dialog gets no parameter delegate either.
            EditSettings = EditSettingsEx(sProfileName, sStrategyPath, Nothing, Nothing)

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)

        End Try
    End Function

    Public Overrides Function EditSettingsEx(ByVal sProfileName As String, ByVal sPath As String, ByVal delAddParam As DelegateAddStrategyFinderParameter, ByVal delAddBlock As DelegateAddStrategyMakerBlock) As Boolean
        '###################################################################################
        'Creates form to edit block settings for a strategy
        '###################################################################################
        Dim sSource As String = String.Empty

        Try
            Dim frm As New frmBlockVoting
            ' The control is filled from the current settings, with all three feature flags False
            ' for a block-level dialog.
            InitUI(frm.ctlBlockVoting1, False, False, False, delAddParam)
            ' Values are copied back only on OK. Cancel leaves both the settings and mbDirty as
            ' they were.
            Dim bOK As Boolean = (frm.ShowDialog() = Windows.Forms.DialogResult.OK)
            If bOK Then
                GetValuesFromUI(frm.ctlBlockVoting1)
            End If

            ' The dialog is disposed only after the values are read from its control.
            frm.Dispose()
            EditSettingsEx = bOK

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)

        End Try
    End Function

    Public Overrides Sub SetTimeFrames(ByVal nNumPCs As Short, ByRef anPeriodicity() As enuPeriodicity, ByRef anCompression() As Short)
        '***********************************************************************************
        'Description: Sets the time frames for a voting element in a Super Train
        'Parameters: nNumPCs - the number of periodicities / compressions
        '            anPeriodicity - the periodicities
        '            anCompression - the compressions
        '***********************************************************************************
        Dim sSource As String = String.Empty
        Try
            Dim oPeriod As OSUtility.CPeriod
            Dim nPC As Integer

            ' CPeriod serves as the comparer and as both key and value. A repeated periodicity and
            ' compression pair makes SortedList.Add throw, which reaches the When filter.
            mcolTimeframes = New SortedList(New OSUtility.CPeriod, nNumPCs)
            'Load the time frames collection
            For nPC = 0 To (nNumPCs - 1)
                ' Array.GetValue reads the ByRef arrays, and each pair is converted to the enum
                ' and a Short before the CPeriod is built.
                oPeriod = New OSUtility.CPeriod(CType(anPeriodicity.GetValue(nPC), enuPeriodicity), CShort(anCompression.GetValue(nPC)))
                mcolTimeframes.Add(oPeriod, oPeriod)
            Next

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)

        End Try
    End Sub

    Public Overrides Sub GetParameterList(ByVal colList As SortedList)
        Dim sSource As String = String.Empty
        Try

            'return the parameter list
            colList.Add("Tolerance", EldeLin.enuFieldType.enuFieldTypeLong)
            ' These five names must match the keys SetParameters looks for. Both enums are offered
            ' as long fields because they are handled as integers.
            colList.Add("VoteMethod", EldeLin.enuFieldType.enuFieldTypeLong)
            colList.Add("VotePct", EldeLin.enuFieldType.enuFieldTypeSingle)
            colList.Add("ConflictResolution", EldeLin.enuFieldType.enuFieldTypeLong)
            colList.Add("ConflictPct", EldeLin.enuFieldType.enuFieldTypeSingle)

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)

        End Try
    End Sub

    ''' <summary>
    ''' Only keys present in the list change. Missing ones keep their values, and no range is
    ''' checked: a VoteMethod outside the enum makes GenerateSignal return 0 for every record.
    ''' </summary>
    Public Overrides Sub SetParameters(ByVal colList As SortedList, ByVal bResetTraining As Boolean)
        Dim sSource As String = String.Empty
        Try

            If colList.Contains("Tolerance") = True Then
                mnTolerance = CInt(colList.Item("Tolerance"))
            End If
            If colList.Contains("VoteMethod") = True Then
                mnVoteMethod = CType(colList.Item("VoteMethod"), enuVoteMethod)
            End If
            If colList.Contains("VotePct") = True Then
                mfVotePct = CSng(colList.Item("VotePct"))
            End If
            If colList.Contains("ConflictResolution") = True Then
                mnConflictResolution = CType(colList.Item("ConflictResolution"), enuConflictResolution)
            End If
            If colList.Contains("ConflictPct") = True Then
                mfConflictPct = CSng(colList.Item("ConflictPct"))
            End If
            ' Any parameter update counts as new settings, even if the values are unchanged.
            ' mbDirty is not touched here.
            mdSettingsDate = Now

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)

        End Try
    End Sub

    Public Overrides Sub SetBlocks(ByVal sBaseStrategy As String, ByVal asBaseUniqueID() As String, ByVal asStrategy() As String, ByVal asUniqueID() As String, ByVal nIndex As Integer, ByVal bSaveSettings As Boolean)
        Dim sSource As String = String.Empty
        Try

            ' With no strategy list, the settings come from the base strategy under the indexed
            ' base ID; otherwise the parallel arrays give both strategy and ID at nIndex.
            Dim sStrategy, sUniqueID As String
            If asStrategy Is Nothing Then
                sStrategy = sBaseStrategy
                sUniqueID = asBaseUniqueID(nIndex)
            Else
                sStrategy = asStrategy(nIndex)
                sUniqueID = asUniqueID(nIndex)
            End If

            ' Strategy files are looked up by name as .ots files under the user application path.
            Dim sPath As String = UserAppPath & "\Strategies\" & sStrategy & ".ots"
            Dim oIni As OSUtility.CIni = New OSUtility.CIni(sPath, sUniqueID, "", Nothing)

            ' The source block's settings are copied into this instance; the block keeps its own
            ' msUniqueID.
            ApplySettings(oIni)
            oIni.Dispose()
            If bSaveSettings Then
                ' Deleting first drops this block's table in the base strategy, so SaveSettings
                ' writes a fresh section instead of merging with old rows.
                sPath = UserAppPath & "\Strategies\" & sBaseStrategy & ".ots"
                DeleteSettings(sPath)
                SaveSettings(sPath, True)
            End If

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)

        End Try
    End Sub


#Region " State Machine "
    Public Overrides Sub Plot(ByVal sUniqueID As String, ByVal sName As String, ByVal oDP As EldeLin.CNSDPBase, ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal oSymbol As EldeLin.INSSymbol, ByVal oResult As EldeLin.CVotingResultBase, ByVal oSignals As EldeLin.CVotingSignalsBase, ByVal oPlot As EldeLin.CSystemPlotExBase, ByVal oDisplaySettings As EldeLin.INSDisplaySettings, ByRef tSettings As EldeLin.TypeAnalyzeSettings)
        'Description: Plots the Voting Element line on the plot region daily or end of day signal marks
        'Parameters: oDP - the data provider to use
        '            nPeriodicity - the periodicity of the signal time series to retrieve
        '            nCompression - the compression of the signal time series to retrieve
        '            nStartRec - the start record to plot from
        '            nNumRec - the number of recs to plot
        '            oResult - the result object to plot from
        '            oSignals - the signals object to plot from, if empty then plot signals
        '            oPlot - the plot control to plot to
        '            oDisplaySettings - EODPlotCfg.ini based display settings for this strategy
        Dim sSource As String = String.Empty
    End Sub

    Public Overrides Sub ClickVote(ByVal nButton As Short, ByVal nShift As Short, ByVal sStrategyID As String, ByVal sBlockID As String, ByVal oDP As CNSDPBase, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As INSSymbol, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lRec As Integer, ByVal sStrategyPath As String)
        '***********************************************************************************
        'Description: Handles the user clicking on a vote (box or band)
        'Parameters: nButton - the mouse button clicked
        '            nShift - the mouse shift key status
        '            sStrategyID - the ID of the selected strategy
        '            sBlockID - the ID of the clicked block
        '            oDP - the data provider to use
        '            oResult - the result object
        '            oSignals - the signals object with the plotted vote
        '            nPeriodicity - the periodicity of the vote which was clicked
        '            nCompression - the compression of the vote which was clicked
        '            lRec - the record clicked
        '            sStrategyPath - the path to the strategy
        '***********************************************************************************
        Dim sSource As String = String.Empty
        Try

            ' Button 1 with shift state 0 goes to DoAssistant and with shift state 1 to
            ' DoVoteProbe. Any other combination does nothing.
            If nButton = 1 And nShift = 0 Then
                DoAssistant()
            ElseIf nButton = 1 And nShift = 1 Then
                DoVoteProbe()
            End If

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)

        End Try
    End Sub

    Public Overrides Sub ClickTrack(ByVal nButton As Short, ByVal nShift As Short, ByVal sUniqueID As String, ByVal oDP As CNSDPBase, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tSettings As TypeAnalyzeSettings, ByVal sName As String, ByVal nType As enuTrackType)
        '***********************************************************************************
        'Description: Handles the user clicking on a track (dot, plus, minus)
        'Parameters: nButton - the mouse button clicked
        '            nShift - the mouse shift key status
        '            sUniqueID - the unique ID of the clicked block
        '            oDP - the data provider to use
        '            oResult - the result object
        '            oSignals - the signals object to work on
        '            nPeriodicity - the periodicity of the signals to process
        '            nCompression - the compression of the signals to process
        '            nType - the track type (plus, minus, dot) that was clicked
        '***********************************************************************************
        Dim sSource As String = String.Empty
    End Sub

    Public Overrides Sub Analyze(ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal bOptimize As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As INSSymbol, ByVal oResult As CVotingResultBase, ByRef oSignals As CVotingSignalsBase, ByRef anScoreLong() As Short, ByRef anScoreShort() As Short)
        '***********************************************************************************
        'Description: Executes the voting rules
        'Parameters: oDP - the data provider to use
        '            nPeriodicity - the periodicity of the signal time series to retrieve
        '            nCompression - the compression of the signal time series to retrieve
        '            lStartRec - the start record
        '            lNumRec - the number of recs to analyze (starting at lStartRec)
        '            bOptimize - optimize if True, normal case if False
        '            tSettings - settings for the analysis
        '            oSymbol - the symbol object for a instrument level strategy, nothing for a portfolio level strategy
        '            oResult - the result object for a block, nothing for a strategy
        '            oSignals - the signals object
        '***********************************************************************************
        Dim sSource As String = String.Empty

        Try
            ' The period key tells Vote which time series of the signals to read and write.
            Dim oPeriod As New OSUtility.CPeriod(nPeriodicity, nCompression)
            ' With no signals object there is nothing to vote on, and TickCount is left unchanged.
            If oSignals Is Nothing Then
                Exit Sub
            End If

            ' nProbeRec -1 means normal mode: results are written into oSignals rather than
            ' captured for a probe, and no probe structure is needed.
            Vote(oDP, oResult, oSignals, oPeriod, lStartRec, lNumRec, tSettings, -1, Nothing)
            ' TickCount for this period rises once per completed vote. An exception inside Vote
            ' skips it, because the catch below takes over.
            oSignals.TickCount(nPeriodicity, nCompression) += 1

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)

        End Try
    End Sub

    Friend Sub InitUI(ByVal oCtl As ctlBlockVoting, ByVal bStrategyVoting As Boolean, ByVal bEnableBestScore As Boolean, ByVal bARM2 As Boolean, ByVal delAddparam As DelegateAddStrategyFinderParameter)
        ' Hands the current settings to the control. GetValuesFromUI reads them back after
        ' editing.
        oCtl.Initialize(bStrategyVoting, bEnableBestScore, bARM2, mnTolerance, mnVoteMethod, mfVotePct, mnConflictResolution, mfConflictPct, delAddparam)
    End Sub

    ''' <summary>
    ''' Snapshots the settings before and after reading the control, through the same
    ''' SaveINISettings used for storage. A nonzero CompareTo marks the block dirty. An unchanged
    ''' edit never clears an earlier dirty state, because of the Or.
    ''' </summary>
    Friend Sub GetValuesFromUI(ByVal oCtl As ctlBlockVoting)
        Dim oIni1, oIni2 As OSUtility.CIni

        oIni1 = New OSUtility.CIni
        oIni2 = New OSUtility.CIni
        SaveINISettings(oIni1)

        oCtl.GetValues(mnTolerance, mnVoteMethod, mfVotePct, mnConflictResolution, mfConflictPct)

        SaveINISettings(oIni2)
        mbDirty = mbDirty Or (oIni2.CompareTo(oIni1) <> 0)
    End Sub

    ''' <summary>
    ''' The vote method and percent are stored under the keys "FilterMethod" and "FilterPct", and
    ''' ApplySettings must read the same names. Enums are written as integers.
    ''' </summary>
    Friend Sub SaveINISettings(ByVal oIni As OSUtility.CIni)
        oIni.SaveData("General", "VotingTolerance", mnTolerance)
        oIni.SaveData("General", "FilterMethod", CInt(mnVoteMethod))
        oIni.SaveData("General", "FilterPct", mfVotePct)
        oIni.SaveData("General", "ConflictResolution", CInt(mnConflictResolution))
        oIni.SaveData("General", "ConflictPct", mfConflictPct)
        oIni.SaveData("General", "SettingsDate", mdSettingsDate)
    End Sub

    ''' <summary>
    ''' Every value falls back to its default when the key is missing, so an empty CIni yields the
    ''' defaults the parameterless constructor relies on.
    ''' </summary>
    Private Sub ApplySettings(ByVal oIni As OSUtility.CIni)
        'initialize remaining variables with default values
        mnTolerance = oIni.LoadData("General", "VotingTolerance", 0)
        mnVoteMethod = CType(oIni.LoadData("General", "FilterMethod", CInt(enuVoteMethod.enuAny)), enuVoteMethod)
        mfVotePct = oIni.LoadData("General", "FilterPct", 0.6!)
        Dim vntValue As Integer
        ' Read into an Integer first, then cast to the enum. An out-of-range stored number becomes
        ' an enum value that the Select statements fall through.
        vntValue = oIni.LoadData("General", "ConflictResolution", CInt(enuConflictResolution.enuIgnore))
        mnConflictResolution = CType(vntValue, enuConflictResolution)
        ' Conflict percent defaults to 0.7 as a fraction, matching the enuPercent branch of
        ' ResolveConflict.
        mfConflictPct = oIni.LoadData("General", "ConflictPct", 0.7!)
        'VB6 will return a 0 if the date is not in the INI file
        'VB2005 will thrown an exception trying to convert a 0 to a Date/Time
        mdSettingsDate = oIni.LoadData("General", "SettingsDate", #1/1/1970#)

    End Sub

    Private Sub Vote(ByVal oDP As EldeLin.CNSDPBase, ByVal oResult As CVotingResultBase, ByVal oSignals As EldeLin.CVotingSignalsBase, ByVal oPeriod As OSUtility.CPeriod, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef tSettings As TypeAnalyzeSettings, ByVal nProbeRec As Integer, ByRef tVotingProbe As ctlBlockVotingProbe.tVotingProbe)
        Dim nRec As Integer
        Dim nSig As Integer
        Dim anLongSigVotes(), anShortSigVotes(), anExitSigVotes() As Short
        Dim asSources() As String
        Dim anVotedSig() As Integer
        Dim atPatternInfo() As EldeLin.TypePatternSystemInfo
        Dim anVotedRec() As Integer
        Dim anSigType() As Short
        Dim asVotedSources() As String
        Dim nBarOffset As Integer
        Dim nNum As Integer
        Dim nNum2 As Integer
        Dim nNum3 As Integer

        ' Without a data provider nothing is voted and oSignals is left untouched.
        If oDP Is Nothing Then Exit Sub

        Dim oProbe() As CAIProbe
        Dim oVotedProbe() As CAIProbe
        Dim nNumVotedProbe As Integer
        Dim nNumVoted As Integer

        'make sure signal lists are long enough for the record count
        If OSUtility.CStrategyBlockUtils.NeedToOptimize(tSettings, mdSettingsDate, tSettings.bForceFullOptimization) Then
            ' tSettings is ByRef, so the caller sees this flag. It is only ever set to True here,
            ' never cleared.
            tSettings.bOptimized = True
        End If
        ' Each array spans record 0 up to the last requested record, so it can be indexed by
        ' record number directly. With start 100 and count 50, indices run 0 to 149 and records
        ' below 100 stay zero.
        ReDim anShortSigVotes(nStartRec + nNumRec - 1)
        ReDim anLongSigVotes(nStartRec + nNumRec - 1)
        ReDim anExitSigVotes(nStartRec + nNumRec - 1)
        ReDim asSources(nStartRec + nNumRec - 1)
        ReDim anVotedSig(nStartRec + nNumRec - 1)
        ReDim atPatternInfo(nStartRec + nNumRec - 1)
        ReDim anVotedRec(nStartRec + nNumRec - 1)
        ReDim asVotedSources(nStartRec + nNumRec - 1)
        ReDim anSigType(nStartRec + nNumRec - 1)

        ' When SignalsSources is True, these stay Nothing and AddSignalsToVote skips the
        ' per-record AI info.
        If Me.SignalsSources = False Then
            ReDim oProbe(nStartRec + nNumRec - 1)
            ReDim oVotedProbe(nStartRec + nNumRec - 1)
        End If

        ' Starts with 33 slots. AddSignalsToVote grows it in place, for example from upper bound
        ' 32 to 49 when the 34th source arrives.
        Dim atData(32) As TypeVoteData
        Dim nNumData As Integer

        'Add signals to votes
        nNum = 0
        nNumData = 0
        ' With no children, the signals object itself is the only source; otherwise each child is
        ' tallied into the same arrays. nNum counts sources that passed, and nNumData counts those
        ' that contributed signals.
        If oSignals.NumChildSignals = 0 Then
            nNum = nNum + AddSignalsToVote(oSignals, oPeriod, False, anLongSigVotes, anShortSigVotes, anExitSigVotes, anSigType, oProbe, atData, nNumData, asSources)
        Else
            For nBarOffset = 0 To oSignals.NumChildSignals - 1
                nNum = nNum + AddSignalsToVote(oSignals.ChildSignals(nBarOffset), oPeriod, False, anLongSigVotes, anShortSigVotes, anExitSigVotes, anSigType, oProbe, atData, nNumData, asSources)
            Next
        End If

        Dim anLong(), anShort(), anExit() As Short
        'Check for a best rank voting
        If mnVoteMethod = enuVoteMethod.enuBestRank Then
            ReDim anShort(nStartRec + nNumRec - 1)
            ReDim anLong(nStartRec + nNumRec - 1)
            ReDim anExit(nStartRec + nNumRec - 1)
            nNum = 0
            nNumData = 0
            'For each source...
            If oSignals.NumChildSignals = 0 Then
                nNum = nNum + AddSignalsToVote(oSignals, oPeriod, True, anLong, anShort, anExit, anSigType, oProbe, atData, nNumData, asSources)
            Else
                For nBarOffset = 0 To oSignals.NumChildSignals - 1
                    nNum = nNum + AddSignalsToVote(oSignals.ChildSignals(nBarOffset), oPeriod, True, anLong, anShort, anExit, anSigType, oProbe, atData, nNumData, asSources)
                    ' Children are taken in order, and the first child that has its own vote and
                    ' has counted at least one source ends the search, so earlier children outrank
                    ' later ones.
                    If (oSignals.ChildSignals(nBarOffset).HasVote() And nNum >= 1) Then
                        Exit For
                    End If
                Next
            End If
        Else
            ' Outside best rank, the same first-pass tallies drive both signal generation and
            ' conflict resolution.
            anLong = anLongSigVotes
            anShort = anShortSigVotes
            anExit = anExitSigVotes
        End If

        'Set an empty vote line if there are no signals
        If nNum = 0 Or nNumData = 0 And nProbeRec = -1 Then
            oSignals.SetVoteLine(oPeriod.Periodicity, oPeriod.Compression, oDP.NumRec, nNumVoted, anVotedSig, anVotedRec, atPatternInfo, anSigType, anSigType)
            Exit Sub
        End If

        For nRec = nStartRec To nStartRec + nNumRec - 1

            ' Returns 0, 1, 2 or 4, or a combination of these under enuAnyExtended.
            ' anSigType(nRec) receives the score only in best-score mode, and asSources(nRec) is
            ' replaced in best-rank and best-score modes.
            nSig = GenerateSignal(mnVoteMethod, mfVotePct, nRec, atData, nNumData, nNum, anLong(nRec), anShort(nRec), anExit(nRec), asSources(nRec), anSigType(nRec))
            ' In probe mode the tallies and the method's result for the probed record are copied
            ' out for display.
            If nProbeRec = nRec Then
                tVotingProbe.nLongs = anLong(nRec)
                tVotingProbe.nShorts = anShort(nRec)
                tVotingProbe.nVoteMethodSig = OSUtility.SigSign(nSig)
                tVotingProbe.nSources = nNum
                tVotingProbe.atData = atData
            End If
            'check for boxsignals
            If nSig <> 0 Then
                ' OrElse skips ResolveConflict under enuAnyExtended, so every combined signal is
                ' kept. Otherwise the first-pass tallies judge the signal, even in best-rank mode.
                If mnVoteMethod = enuVoteMethod.enuAnyExtended OrElse ResolveConflict(nSig, mnConflictResolution, mfConflictPct, anLongSigVotes(nRec), anShortSigVotes(nRec), anExitSigVotes(nRec)) Then
                    anVotedSig(nNumVoted) = nSig
                    anVotedRec(nNumVoted) = nRec
                    ' Pattern info comes from the first source whose record list holds this exact
                    ' record. Later sources are not consulted once it is found.
                    For nNum2 = 0 To nNumData - 1
                        With atData(nNum2)
                            If Not .atPatternInfo Is Nothing Then
                                nNum3 = System.Array.BinarySearch(.anRec, nRec)
                                If nNum3 >= 0 Then
                                    'This assumes the same pattern info for all sources
                                    atPatternInfo(nNumVoted) = .atPatternInfo(nNum3)
                                    Exit For
                                End If
                            End If
                        End With
                    Next
                    ' Sources are kept in step with anVotedSig, one entry per voted signal.
                    If mbSignalsSources Then
                        asVotedSources(nNumVoted) = asSources(nRec)
                    End If
                    nNumVoted = nNumVoted + 1
                    ' Only records that received probe info are added, so oVotedProbe can be
                    ' shorter than the voted list and is not index-aligned with it.
                    If Not mbSignalsSources AndAlso Not oProbe(nRec) Is Nothing Then
                        oVotedProbe(nNumVotedProbe) = oProbe(nRec)
                        nNumVotedProbe = nNumVotedProbe + 1
                    End If
                End If
            End If
            If nProbeRec = nRec Then tVotingProbe.nConflictResSig = OSUtility.SigSign(nSig)
        Next nRec
        ' Results are written only in normal mode. A probe run leaves oSignals as it was at this
        ' point.
        If nProbeRec = -1 Then
            oSignals.SetVoteLine(oPeriod.Periodicity, oPeriod.Compression, oDP.NumRec, nNumVoted, anVotedSig, anVotedRec, atPatternInfo, anSigType, anSigType)
            If nNumVotedProbe > 0 Then
                ' AI info can only be attached through CVotingSignals, so oSignals must be of that
                ' type whenever probe info was collected.
                CType(oSignals, CVotingSignals).SetVoteLineAIInfo(oPeriod.Periodicity, oPeriod.Compression, nNumVotedProbe, oVotedProbe)
            End If

            If mbSignalsSources = True Then
                oSignals.SetVoteLineSource(oPeriod.Periodicity, oPeriod.Compression, nNumVoted, asVotedSources)
            End If
        End If
    End Sub

    ''' <summary>
    ''' A source with its own vote counts once if VotedPassed and contributes its voted signals.
    ''' Other sources contribute each valid track of the requested period. The return counts
    ''' sources, including ones with no signals: three valid tracks, one of them empty, return 3 but
    ''' add only 2 data entries.
    ''' </summary>
    Private Function AddSignalsToVote(ByVal oSignals As EldeLin.CVotingSignalsBase, ByVal oPeriod As OSUtility.CPeriod, ByVal bBestRank As Boolean, ByVal anLong() As Short, ByVal anShort() As Short, ByVal anExit() As Short, ByVal anVotedScore() As Short, ByVal aoVotedAIInfo() As CAIProbe, ByRef atData() As TypeVoteData, ByRef nNumData As Integer, ByRef asSources() As String) As Integer

        If oSignals.HasVote() Then
            ' A voting source that did not pass adds neither data nor a count.
            If oSignals.VotedPassed() Then
                Dim anSig(), anRec() As Integer
                Dim anLongScore(), anShortScore() As Short
                Dim atPatternInfo() As EldeLin.TypePatternSystemInfo
                Dim nNumSig As Integer = CType(oSignals, EldeLin.CVoteLineBase).VotedSignals(oPeriod.Periodicity, oPeriod.Compression, anSig, anRec, atPatternInfo, anLongScore, anShortScore)
                If nNumSig > 0 Then
                    ' Grows to 17 slots past the current count once every slot is used. atData is
                    ' ByRef so the caller keeps the larger array.
                    If nNumData > atData.Length - 1 Then
                        ReDim Preserve atData(nNumData + 16)
                    End If
                    With atData(nNumData)
                        .anSig = anSig
                        .anRec = anRec
                        .atPatternInfo = atPatternInfo
                        .anLongScore = anLongScore
                        .anShortScore = anShortScore
                        .nNumSig = nNumSig
                        ' For a voting source, the source and block IDs are the same.
                        .sSource = oSignals.UniqueID()
                        .sBlock = oSignals.UniqueID()
                        If Me.SignalsSources = True Then
                            .nNumAIInfo = 0
                        Else
                            ' Asks for AI info per signal only when source IDs are not being
                            ' collected, and stores the count used to bound lookups.
                            .nNumAIInfo = CType(oSignals, CVotingSignals).GetSignalAIInfo(oPeriod.Periodicity, oPeriod.Compression, .aoAIInfo)
                        End If
                    End With
                    ' Voted sources pass bStopOnExit True, so extra exit signals end their
                    ' windows; track sources below pass False.
                    AddSignalsToVote(oSignals.UniqueID(), atData(nNumData), anLong, anShort, anExit, anVotedScore, asSources, aoVotedAIInfo, True)
                    nNumData = nNumData + 1
                End If
                AddSignalsToVote = AddSignalsToVote + 1
            End If
        Else
            ' The loop bound comes from NumTracks for the requested period, and the track's own
            ' periodicity and compression are returned through TrackSignals.
            For nTrack As Integer = 0 To oSignals.NumTracks(oPeriod.Periodicity, oPeriod.Compression) - 1
                'NOTE: Make sure we are using the original source unique ID
                Dim anSig(), anRec() As Integer
                Dim sSource As String
                Dim bSigValid As Boolean
                Dim nPeriodicity As EldeLin.enuPeriodicity
                Dim nCompression As Short
                Dim atPatternInfo() As EldeLin.TypePatternSystemInfo
                Dim nTrackInfo As Integer
                Dim nNumSig As Integer = oSignals.TrackSignals(oPeriod.Periodicity, oPeriod.Compression, nTrack, sSource, bSigValid, False, nPeriodicity, nCompression, anSig, anRec, atPatternInfo, nTrackInfo)
                ' Tracks from another periodicity or compression are skipped entirely and not
                ' counted.
                If nPeriodicity = oPeriod.Periodicity And nCompression = oPeriod.Compression Then
                    If bSigValid = True Then
                        If nNumSig > 0 Then
                            If nNumData > atData.Length - 1 Then
                                ReDim Preserve atData(nNumData + 16)
                            End If
                            With atData(nNumData)
                                .anSig = anSig
                                .anRec = anRec
                                .atPatternInfo = atPatternInfo
                                .anLongScore = Nothing
                                .anShortScore = Nothing
                                .nNumSig = nNumSig
                                .sSource = sSource
                                .sBlock = oSignals.UniqueID()
                            End With
                            AddSignalsToVote(sSource, atData(nNumData), anLong, anShort, anExit, anVotedScore, asSources, aoVotedAIInfo, False)
                            nNumData = nNumData + 1
                        End If
                        AddSignalsToVote = AddSignalsToVote + 1
                        ' For best rank, only the first valid track of this source is used.
                        If bBestRank Then Exit For
                    End If
                End If
            Next nTrack
        End If

    End Function

    ''' <summary>
    ''' For each signal, chooses one tally by side, with long taking precedence over short and short
    ''' over exit, and adds one vote on every record from the signal's record through its window
    ''' end. Overlapping windows on the same side add up: with tolerance 2 and plain signals on
    ''' records 10 and 11, records 11 and 12 get two votes each.
    ''' </summary>
    Private Sub AddSignalsToVote(ByVal sSource As String, ByVal tData As TypeVoteData, ByVal anLong() As Short, ByVal anShort() As Short, ByVal anExit() As Short, ByVal anVotedScore() As Short, ByVal asSources() As String, ByVal aoVotedAIInfo() As CAIProbe, ByVal bStopOnExit As Boolean)
        Dim nSig, lRec, nNext As Integer
        Dim nStopRec As Integer = -1
        Dim nExtraExitSig As Integer
        Dim anSigVotes() As Short
        Dim bLong, bShort, bExit As Boolean
        Dim oSigInfo As CAIProbe

        For nSig = 0 To tData.nNumSig - 1
            'extract the signal values
            If mnVoteMethod <> enuVoteMethod.enuBestScore And mnVoteMethod <> enuVoteMethod.enuBestRank Then
                If tData.nNumAIInfo <> 0 Then
                    If nSig < tData.nNumAIInfo Then
                        oSigInfo = tData.aoAIInfo(nSig)
                    Else
                        oSigInfo = Nothing
                    End If
                End If
            End If
            ' Long and short depend on the masks chosen by IgnoreReinforcedSignals, while exit
            ' tests a fixed bit in either mode.
            bLong = (tData.anSig(nSig) And mnLongSigMask) <> 0
            bShort = (tData.anSig(nSig) And mnShortSigMask) <> 0
            bExit = (tData.anSig(nSig) And 4) <> 0

            If bLong Then
                anSigVotes = anLong
            ElseIf bShort Then
                anSigVotes = anShort
            ElseIf bExit Then
                anSigVotes = anExit
            Else
                anSigVotes = Nothing
            End If

            If Not anSigVotes Is Nothing Then
                'calculate the last record of the signal
                nStopRec = tData.anRec(nSig) + mnTolerance
                'cap this at the array length
                If nStopRec > anSigVotes.Length - 1 Then
                    nStopRec = anSigVotes.Length - 1
                End If
                For nNext = nSig + 1 To tData.nNumSig - 1
                    ' Relies on ascending anRec. Once a later signal lies beyond the tolerance, no
                    ' further signal can shorten this window.
                    If tData.anRec(nNext) - tData.anRec(nSig) > mnTolerance Then
                        Exit For
                    End If
                    If (tData.anSig(nNext) And mnStopSigMask) <> 0 Then
                        'If we hit a signal with an opposite sign then exit
                        'this will stop any future reinforces signals
                        nStopRec = tData.anRec(nNext) - 1
                        Exit For
                    Else
                        If bStopOnExit Then
                            ' With bStopOnExit, a later signal carrying some but not all of the
                            ' bits in 496 also ends the window; none or all of those bits leave it
                            ' open.
                            nExtraExitSig = tData.anSig(nNext) And 496
                            If nExtraExitSig <> 0 And nExtraExitSig <> 496 Then
                                nStopRec = tData.anRec(nNext) - 1
                                Exit For
                            End If
                        End If
                    End If
                Next nNext

                For lRec = tData.anRec(nSig) To nStopRec
                    anSigVotes(lRec) += 1
                    ' When several sources cover a record, the last one tallied overwrites the AI
                    ' info there.
                    If Not aoVotedAIInfo Is Nothing Then aoVotedAIInfo(lRec) = oSigInfo
                    If mnVoteMethod <> enuVoteMethod.enuBestScore And mnVoteMethod <> enuVoteMethod.enuBestRank Then
                        ' Sources build up as a "|"-prefixed list, for example "|A|B" after
                        ' sources A and B.
                        If mbSignalsSources And sSource.Length > 0 Then asSources(lRec) = asSources(lRec) & "|" & sSource
                        ' Scores are read by record number and the highest across sources is kept,
                        ' in the array the caller passes as anSigType.
                        If bLong AndAlso Not tData.anLongScore Is Nothing Then
                            anVotedScore(lRec) = Math.Max(anVotedScore(lRec), tData.anLongScore(lRec))
                        ElseIf bShort AndAlso Not tData.anShortScore Is Nothing Then
                            anVotedScore(lRec) = Math.Max(anVotedScore(lRec), tData.anShortScore(lRec))
                        End If

                    End If

                Next lRec
            End If
        Next nSig
    End Sub

    ''' <summary>
    ''' Turns one record's tallies into a signal. For enuAny and enuBestRank the share is measured
    ''' against all votes on the record; for enuAll and enuPercent it is measured against the number
    ''' of sources. Long is tested before short and short before exit, so when several sides reach
    ''' the threshold, long wins.
    ''' </summary>
    Private Function GenerateSignal(ByVal nVoteMethod As enuVoteMethod, ByVal fVotePct As Single, ByVal nRec As Integer, ByVal atData() As TypeVoteData, _
                                   ByVal nNumData As Integer, ByVal nNumSources As Integer, ByVal nNumLongs As Integer, _
                                   ByVal nNumShorts As Integer, ByVal nNumExits As Integer, ByRef sSource As String, ByRef nScore As Short) As Integer
        Dim nSum As Single
        Dim fPct As Single
        Dim nExtraExitSignals As Integer

        ' nSum is a Single, so the shares below use floating-point division.
        nSum = nNumLongs + nNumShorts + nNumExits
        ' Returns before the Select, so even best score gives 0 on a record with no tallied votes.
        If nSum = 0 Then Return 0 'No signals

        Select Case nVoteMethod
            Case enuVoteMethod.enuAny
                ' Needs a strict majority of the votes: 2 long and 1 short give 0.667 and a long;
                ' 1 and 1 give 0.5 for each side and no signal.
                fPct = 0.501F 'slightly more than half
            Case enuVoteMethod.enuAnyExtended
                ' Returns every side that has a vote at once, for example 5 for longs plus exits.
                If nNumLongs > 0 Then
                    nExtraExitSignals = 1
                End If
                If nNumShorts > 0 Then
                    nExtraExitSignals = nExtraExitSignals Or 2
                End If
                If nNumExits > 0 Then
                    nExtraExitSignals = nExtraExitSignals Or 4
                End If
                Return nExtraExitSignals
            Case enuVoteMethod.enuAll
                ' With 4 sources, all 4 must vote long for a long; 3 of 4 gives 0.75 and fails.
                fPct = 1.0F 'all
                nSum = nNumSources
            Case enuVoteMethod.enuPercent
                ' With 0.6 and 5 sources, 3 longs give exactly 0.6 and a long.
                fPct = fVotePct
                nSum = nNumSources
            Case enuVoteMethod.enuBestRank
                'Other code checks for a signal source with rank so fill the other fields so there is no additional checking
                fPct = 0.0F
                sSource = "|" & atData(0).sSource
            Case enuVoteMethod.enuBestScore
                ' Decided by score alone; the tallies only had to be nonzero.
                Return FindBestScoreSignal(nRec, atData, nNumData, sSource, nScore)
            Case Else
                Return 0 'Invalid voting method
        End Select

        If nNumLongs > 0 And nNumLongs / nSum >= fPct Then
            Return 1
        ElseIf nNumShorts > 0 And nNumShorts / nSum >= fPct Then
            Return 2
        ElseIf nNumExits > 0 And nNumExits / nSum >= fPct Then
            Return 4
        Else
            Return 0 'No signals
        End If
    End Function

    ''' <summary>
    ''' Checks that the chosen side holds enough of all votes on the record. Any nSig other than 1
    ''' or 2 is judged by its exit share. Under enuNoSignal, 3 longs alone pass, but 3 longs with 1
    ''' exit give 0.75 and fail.
    ''' </summary>
    Private Function ResolveConflict(ByVal nSig As Integer, ByVal nResolution As enuConflictResolution, ByVal fConflictPct As Single, ByVal nNumLongs As Integer, _
                                    ByVal nNumShorts As Integer, ByVal nNumExits As Integer) As Boolean
        Dim nSum As Single
        Dim fPct As Single

        nSum = nNumLongs + nNumShorts + nNumExits
        ' With no votes, the signal is always rejected, whatever the resolution.
        If nSum = 0 Then Return False 'No signals

        Select Case nResolution
            Case enuConflictResolution.enuIgnore
                Return True
            Case enuConflictResolution.enuPercent
                fPct = fConflictPct
            Case enuConflictResolution.enuNoSignal
                fPct = 1.0F
            Case Else
                Return False 'Invalid conflict resolution
        End Select

        If nSig = 1 Then
            Return nNumLongs / nSum >= fPct
        ElseIf nSig = 2 Then
            Return nNumShorts / nSum >= fPct
        Else
            Return nNumExits / nSum >= fPct
        End If

    End Function

    ''' <summary>
    ''' Scans only sources that carry long scores, which are the voting sources, and only signals
    ''' that sit exactly on nRec, not within a tolerance window. The first source with the strictly
    ''' highest anLongScore wins ties, and scores of 0 or below are never picked.
    ''' </summary>
    Private Function FindBestScoreSignal(ByVal nRec As Integer, ByVal atData() As TypeVoteData, ByVal nNumData As Integer, ByRef sSource As String, ByRef nScore As Short) As Integer
        Dim nIndex As Integer
        Dim nRecIndex As Integer
        Dim nSourceIndex As Integer = -1
        Dim nSigIndex As Integer = -1
        Dim nBestScore As Short = 0
        Dim nSig As Integer

        For nIndex = 0 To nNumData - 1
            If Not atData(nIndex).anLongScore Is Nothing Then
                nRecIndex = System.Array.BinarySearch(atData(nIndex).anRec, nRec)
                If nRecIndex >= 0 Then
                    ' A signal whose value is zero under mask 7 is passed over even if it has a
                    ' score.
                    If (atData(nIndex).anSig(nRecIndex) And 7) <> 0 Then
                        If atData(nIndex).anLongScore(nRec) > nBestScore Then
                            nBestScore = atData(nIndex).anLongScore(nRec)
                            nSourceIndex = nIndex
                            nSigIndex = nRecIndex
                        End If
                    End If
                End If
            End If
        Next

        ' No source qualified, so the record gets no signal and the ByRef outputs are left
        ' unchanged.
        If nSourceIndex < 0 Then
            'no score for the record
            Return 0
        End If

        sSource = "|" & atData(nSourceIndex).sSource
        nScore = nBestScore
        nSig = atData(nSourceIndex).anSig(nSigIndex)
        ' The winning signal's side is mapped through the same masks and precedence as in the
        ' tally.
        If (nSig And mnLongSigMask) <> 0 Then
            Return 1
        ElseIf (nSig And mnShortSigMask) <> 0 Then
            Return 2
        ElseIf (nSig And 4) <> 0 Then
            Return 4
        Else
            Return 0
        End If

    End Function

    Private Sub DoAssistant()

    End Sub

    Private Sub DoVoteProbe()

    End Sub

    Friend Sub SetupVoteProbe(ByRef oVotingProbe As ctlBlockVotingProbe, ByVal oSignals As EldeLin.CVotingSignalsBase, ByVal oDP As EldeLin.CNSDPBase, ByVal nRec As Integer, ByRef nVotedSignal As OSUtility.modSignals.enuSigSign)
        ' The probe votes on the data provider's own periodicity and compression.
        Dim oPeriod As New OSUtility.CPeriod(oDP.Periodicity, oDP.Compression)
        Dim tSettings As EldeLin.TypeAnalyzeSettings, tVotingProbe As ctlBlockVotingProbe.tVotingProbe
        ' Runs the full vote over every record but names nRec as the probe record, so Vote copies
        ' that record's tallies and results into tVotingProbe and skips the final vote-line
        ' writes.
        Vote(oDP, Nothing, oSignals, oPeriod, 0, oDP.NumRec, tSettings, nRec, tVotingProbe)
        ' The signal passed back is the one stored for the probed record after the conflict stage.
        nVotedSignal = tVotingProbe.nConflictResSig
        ' Hands the control the probe data along with the current settings, so it can show how the
        ' record was decided.
        oVotingProbe.SetupVoteProbe(tVotingProbe, oDP, nRec, mnTolerance, mnVoteMethod, mfVotePct, mnConflictResolution, mfConflictPct)
    End Sub
#End Region

End Class
