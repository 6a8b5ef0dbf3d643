' Implements a strategy block that keeps a main voted signal line only where other signal lines
' agree with it within a window of bars. Analyze hands each period to AnalyzePC, which builds
' confirming lines from this block's tracks and child blocks through GetSignalsToConfirmWith.
' ConfirmSignals then walks each main signal, lets FindSignal count agreeing longs and shorts
' before and after it, and asks ConfirmSignal to apply the any, all or percentage rule. The
' confirmed line, its scores and the matching AI probes are written back into the same signals
' object. Settings pass through CIni: ApplySettings reads them and SaveINISettings writes them for
' loading, saving and serialization, while mbDirty and mdSettingsDate record when they changed.
Option Strict Off

Imports EldeLin
Imports OSUtility
Imports OSIndicators
Imports System.Runtime.Serialization
Imports System.Runtime.InteropServices

''' <summary>
''' Serialization is custom: only the settings travel, as one CIni under the key oIni, and the
''' voting block is rebuilt when an instance is read back.
''' </summary>
<Serializable()> Public Class CBlockConfirmation : Inherits CStrategyBlockBase : Implements ISerializable

    ''' <summary>
    ''' Voting block set to any; in the current-bar mode, GetSignalsToConfirmWith uses it to merge
    ''' the aligned signals into one voted line that serves as a confirming line.
    ''' </summary>
    Private moVote As CBlockVoting

    ''' <summary>
    ''' Bars to look back from a main signal for a confirming signal; AnalyzePC copies it into each
    ''' confirming slot, except that it becomes 0 for lines whose timeframe ranks below the analyzed
    ''' one.
    ''' </summary>
    Private mnToleranceBefore As Integer
    ''' <summary>
    ''' Bars to look forward from a main signal; handled per slot like the look-back tolerance, and
    ''' also returned as the look-ahead by SetupVoteProbe.
    ''' </summary>
    Private mnToleranceAfter As Integer
    ''' <summary>
    ''' Rule that ConfirmSignal applies to the counts: any, all, or a percentage of the confirming
    ''' slots.
    ''' </summary>
    Private mnConfirmMethod As enuConfirmationMethod
    ''' <summary>
    ''' Fraction from 0 to 1, 0.6 by default, used only by the percentage rule; for example, 3
    ''' agreeing slots out of 5 give 0.6, which meets the default.
    ''' </summary>
    Private mfConfirmPct As Single
    ''' <summary>
    ''' Chooses between the current-bar path, where aligned signals are voted by moVote, and the
    ''' per-line path in AnalyzePC and GetSignalsToConfirmWith; ApplySettings and SaveINISettings do
    ''' not read or write it.
    ''' </summary>
    Private mnHigherTimeframesMethod As enuHigherTimeframesMethod
    ''' <summary>
    ''' Handed to the editing control by InitUI and exposed through SignalsTimeframe; AnalyzePC does
    ''' not read it.
    ''' </summary>
    Private mnSignalsTimeframe As Integer

    '***********************************************************************************************************************
    '*************************************************  SERIALIZATION  *****************************************************
#Region "SERIALIZATION"

    ''' <summary>
    ''' A new block has the settings LoadSettings gives when nothing is stored (tolerances 1, any
    ''' confirmation at 60 percent) and the voting block, set to any, that votes aligned signals.
    ''' </summary>
    Public Sub New()
        ApplySettings(New CIni())

        ' The voting block is not part of the stored settings, so each constructor builds it the
        ' same way, with the any method and this block's unique ID.
        moVote = New CBlockVoting()
        moVote.VoteMethod = CBlockVoting.enuVoteMethod.enuAny
        moVote.UniqueID = msUniqueID

        ' Marked dirty so that the first SaveSettings stamps a new settings date.
        mbDirty = True
    End Sub

    Protected Sub New(ByVal oData As SerializationInfo, ByVal oContext As StreamingContext)
        Dim oIni As CIni

        ' Only the CIni written by GetObjectData is read; the voting block below is recreated
        ' rather than deserialized.
        oIni = oData.GetValue("oIni", GetType(CIni))
        ApplySettings(oIni)

        moVote = New CBlockVoting()
        moVote.VoteMethod = CBlockVoting.enuVoteMethod.enuAny
        moVote.UniqueID = msUniqueID

        ' A deserialized copy counts as changed and gets a fresh settings date, which is the date
        ' AnalyzePC later passes to NeedToOptimize.
        mbDirty = True
        mdSettingsDate = Now
    End Sub

    <Security.Permissions.SecurityPermission(Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)> Protected Sub GetObjectData(ByVal oData As SerializationInfo, ByVal oContext As StreamingContext) Implements ISerializable.GetObjectData
        Dim oIni As CIni

        'Set UnAssociated parameter values
        oIni = New CIni()
        ' Settings are captured into an in-memory CIni with the same keys that ApplySettings reads
        ' back in the deserializing constructor.
        Me.SaveINISettings(oIni)

        'Add parameters to serialized data
        oData.AddValue("oIni", oIni, GetType(CIni))
    End Sub

#End Region 'Serialization

    '***********************************************************************************************************************
    '***************************************  OVERRIDES/IMPLEMENTATION  ****************************************************
#Region "IMPLENTATION"

    ''' <summary>
    ''' Each descriptive member returns a constant inside the same guard. The When filter lets
    ''' FilterNativeException decide, before the stack unwinds, whether the exception is caught and
    ''' logged. When it is logged, the member returns its type's default (Nothing, 0 or False);
    ''' otherwise the exception propagates to the caller.
    ''' </summary>
    Public Overrides Function Name() As String
        Dim s As String
        Dim sNativeException As String = String.Empty

        Try
            s = "SimpleConfirmation"
            Name = s
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeException, False)
        End Try
    End Function

    Public Overrides Function Description() As String
        Dim s As String
        Dim sNativeException As String = String.Empty

        Try
            s = "Confirms signals"
            Description = s
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeException, False)
        End Try
    End Function

    Public Overrides Function LongDescription() As String
        Dim s As String
        Dim sNativeException As String = String.Empty

        Try
            s = "Performs signal's confirmaton between different signals lines, that can be the same periodicity or different periodicities"
            LongDescription = s
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeException, False)
        End Try
    End Function

    Public Overrides ReadOnly Property Symbol() As String
        Get
            Dim s As String
            Dim sNativeException As String = String.Empty

            Try
                s = ""
                Symbol = s
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeException, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Reports 0 rather than a period; the period actually analyzed arrives through Analyze's own
    ''' parameters.
    ''' </summary>
    Public Overrides ReadOnly Property Timeframe() As Integer
        Get
            Dim n As Integer
            Dim sNativeException As String = String.Empty

            Try
                n = 0
                Timeframe = n
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeException, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' True; AnalyzePC expects the line to confirm at ChildSignals(0) and reads the confirming
    ''' child lines from index 1 on.
    ''' </summary>
    Public Overrides ReadOnly Property AcceptsMultipleConnections() As Boolean
        Get
            Dim b As Boolean
            Dim sNativeException As String = String.Empty

            Try
                b = True
                AcceptsMultipleConnections = b
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeException, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property HasTracks() As Boolean
        Get
            Dim b As Boolean
            Dim sNativeException As String = String.Empty

            Try
                b = False
                HasTracks = b
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeException, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' True; the block produces a vote line, which AnalyzePC writes with SetVoteLineRange.
    ''' </summary>
    Public Overrides ReadOnly Property HasVote() As Boolean
        Get
            Dim b As Boolean
            Dim sNativeException As String = String.Empty

            Try
                b = True
                HasVote = b
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeException, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property HasFilters() As Boolean
        Get
            Dim b As Boolean
            Dim sNativeException As String = String.Empty

            Try
                b = False
                HasFilters = b
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeException, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Forwards to the database-aware overload with no database, so the strategy path is the
    ''' location read.
    ''' </summary>
    Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String)
        Dim sNativeException As String = String.Empty

        Try
            LoadSettings(sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, Nothing, Nothing)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeException, False)
        End Try
    End Sub

    Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String, ByVal oDB As dao.Database, ByVal oADOConn As System.Data.OleDb.OleDbConnection)
        Dim sPath As String
        Dim oIni As CIni = Nothing
        Dim sSection As String
        Dim sNativeException As String = String.Empty

        Try
            ' When a database is given, its Name replaces the strategy path, both for the progress
            ' text and for the CIni.
            If oDB Is Nothing Then
                sPath = sStrategyPath
            Else
                sPath = oDB.Name
            End If

            goProcess.ProcessMajor = TL("Loading: %1: %2", {IO.Path.GetFileNameWithoutExtension(sPath), msUniqueID})

            sSection = msUniqueID
            oIni = New CIni(sPath, sSection, sStrategyPassWord, oDB)
            ' The section read is named after the block's unique ID, so each block keeps its
            ' settings apart within one strategy.
            ApplySettings(oIni)

            'Check if its a newly loaded block from an existing strategy without SettingsDate
            If mdSettingsDate = New Date(621355968000000000) Then
                mdSettingsDate = Now
                oIni.SaveData("General", "SettingsDate", mdSettingsDate)
            End If

            ' The values in memory now match what is stored.
            mbDirty = False
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeException, False)
        Finally
            ' Disposal sits in Finally so the CIni is released even when loading fails and the
            ' error is logged.
            If Not oIni Is Nothing Then oIni.Dispose()
        End Try
    End Sub

    Public Overrides Sub SaveSettings(ByVal sPath As String, ByVal bReSave As Boolean)
        Dim oIni As CIni
        Dim sNativeException As String = String.Empty

        Try
            'Init the INI File
            oIni = New CIni(sPath, msUniqueID)

            goProcess.ProcessMajor = TL("Saving: %1: %2", {IO.Path.GetFileNameWithoutExtension(sPath), msUniqueID})

            ' The date moves only when settings changed, so saving an unchanged block keeps the
            ' date that AnalyzePC hands to NeedToOptimize.
            If mbDirty Then
                mdSettingsDate = Now
            End If

            'Set parameter values
            SaveINISettings(oIni)
            ' Cleared only after SaveINISettings returns; if writing throws, the block stays
            ' dirty.
            mbDirty = False

            oIni.Dispose()
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeException, False)
        End Try
    End Sub

    Public Overrides Function EditSettings(ByVal sProfileName As String, ByVal sStrategyPath As String, ByVal delAddBlock As DelegateAddStrategyMakerBlock) As Boolean
        Dim sNativeException As String = String.Empty

        Try
            ' delAddBlock is not passed on, and the editor opens without a parameter callback.
            EditSettings = EditSettingsEx(sProfileName, sStrategyPath, Nothing, Nothing)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeException, False)
        End Try
    End Function

    ''' <remarks>Must be the public or re-entrant code will not find it to call it.</remarks>
    Public Overrides Function EditSettingsEx(ByVal sProfileName As String, ByVal sPath As String, ByVal delAddParam As DelegateAddStrategyFinderParameter, ByVal delAddBlock As DelegateAddStrategyMakerBlock) _
        As Boolean
        Dim frm As frmBlockConfirmation
        Dim sNativeException As String = String.Empty
        Dim delAddParameter As DelegateAddStrategyFinderParameter

        Try
            frm = New frmBlockConfirmation()

            ' The caller's callback is kept on the block, while the control receives
            ' AddStrategyFinderParameters, and only when a callback was given; otherwise the local
            ' stays Nothing and the control gets Nothing.
            mdelAddParam = delAddParam
            If Not mdelAddParam Is Nothing Then
                delAddParameter = AddressOf AddStrategyFinderParameters
            End If

            InitUI(frm.ctlBlockConfirmation1, delAddParameter)

            ' Values are read back only when the dialog closes with OK; cancelling leaves the
            ' settings and mbDirty as they were.
            EditSettingsEx = (frm.ShowDialog() = DialogResult.OK)
            If EditSettingsEx Then
                GetValuesFromUI(frm.ctlBlockConfirmation1)
            End If
            frm.Dispose()
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeException, False)
        End Try
    End Function

    Public Overrides Sub DeleteSettings(ByVal sPath As String)
        Dim db As CADOConnection = Nothing
        Dim sNativeException As String = String.Empty

        Try
            'Open DB
            db = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & _
                             sPath)
            ' Opens the strategy file as an OLE DB database, in which this block's settings form
            ' the table named by its unique ID.
            db.Open()

            'Delete Table, if exists
            If db.TableExists(msUniqueID) Then
                ' Inside brackets a closing bracket is written twice, so an ID such as a]b becomes
                ' [a]]b] and cannot end the identifier early.
                db.ExecuteNonQuery("DROP TABLE [" & Replace(msUniqueID, "]", "]]") & "]")
            End If

            'Close DB
            db.Close()
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeException, False)
        Finally
            ' Disposal in Finally releases the connection even when opening or dropping fails.
            If Not db Is Nothing Then db.Dispose()
        End Try
    End Sub

    Public Overrides Sub SetTimeFrames(ByVal nNumPCs As Short, ByRef anPeriodicity() As enuPeriodicity, ByRef anCompression() As Short)
        Dim i As Integer
        Dim oPeriod As CPeriod
        Dim sNativeException As String = String.Empty

        Try
            'Init the List
            mcolTimeframes = New SortedList(New CPeriod(), nNumPCs)

            'Add PCs to internal list and to list on PC Form
            For i = 0 To nNumPCs - 1
                ' GetValue reads element i from both arrays, so both must hold at least nNumPCs
                ' entries.
                oPeriod = New CPeriod(anPeriodicity.GetValue(i), anCompression.GetValue(i))
                ' Each period is both key and value. A duplicate period makes SortedList.Add
                ' throw; if the filter catches it, the list keeps the periods added so far.
                mcolTimeframes.Add(oPeriod, oPeriod)
            Next
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeException, False)
        End Try
    End Sub

    Public Overrides Sub GetParameterList(ByVal colList As SortedList)
        Dim sNativeException As String = String.Empty

        Try
            ' These names and types must match the keys that SetParameters reads back.
            colList.Add("ToleranceBefore", enuFieldType.enuFieldTypeLong)
            colList.Add("ToleranceAfter", enuFieldType.enuFieldTypeLong)
            colList.Add("ConfirmMethod", enuFieldType.enuFieldTypeLong)
            colList.Add("ConfirmPct", enuFieldType.enuFieldTypeSingle)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeException, False)
        End Try
    End Sub

    Public Overrides Sub SetParameters(ByVal colList As SortedList, ByVal bResetTraining As Boolean)
        Dim sNativeException As String = String.Empty

        Try
            ' Only keys present in the list change a field; because Option Strict is off, the
            ' stored objects are converted implicitly to the field types.
            If colList.Contains("ToleranceBefore") Then mnToleranceBefore = colList.Item("ToleranceBefore")
            If colList.Contains("ToleranceAfter") Then mnToleranceAfter = colList.Item("ToleranceAfter")
            If colList.Contains("ConfirmMethod") Then mnConfirmMethod = colList.Item("ConfirmMethod")
            If colList.Contains("ConfirmPct") Then mfConfirmPct = colList.Item("ConfirmPct")

            ' The date moves even when no key was present, and this is the date AnalyzePC passes
            ' to NeedToOptimize.
            mdSettingsDate = Now
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeException, False)
        End Try
    End Sub

    Public Overrides Sub SetBlocks(ByVal sBaseStrategy As String, ByVal asBaseUniqueID() As String, ByVal asStrategy() As String, ByVal asUniqueID() As String, ByVal nIndex As Integer, ByVal bSaveSettings As Boolean)
        Dim sPath As String
        Dim sStrategy, sUniqueID As String
        Dim oIni As CIni
        Dim sNativeException As String = String.Empty

        Try
            'Select the base path or the search path
            If asStrategy Is Nothing Then
                sStrategy = sBaseStrategy
                sUniqueID = asBaseUniqueID(nIndex)
            Else
                sStrategy = asStrategy(nIndex)
                sUniqueID = asUniqueID(nIndex)
            End If

            'Get the settings from the strategy
            sPath = UserAppPath() & "\Strategies\" & sStrategy & ".ots"
            oIni = New CIni(sPath, sUniqueID, "", Nothing)
            ApplySettings(oIni)
            oIni.Dispose()

            'Save the strategy
            If bSaveSettings Then
                'Replace the settings from the base strategy
                sPath = UserAppPath() & "\Strategies\" & sBaseStrategy & ".ots"
                ' The old table is dropped before SaveSettings writes, so the base strategy ends
                ' up holding exactly the settings just applied.
                DeleteSettings(sPath)
                SaveSettings(sPath, True)
            End If
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeException, False)
        End Try
    End Sub

    Public Overrides Sub Analyze(ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal bOptimize As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As INSSymbol, ByVal oResult As CVotingResultBase, ByRef oSignals As CVotingSignalsBase, ByRef anScoreLong() As Short, ByRef anScoreShort() As Short)
        Dim oPeriod As CPeriod
        Dim sNativeException As String = String.Empty

        Try
            oPeriod = New CPeriod(nPeriodicity, nCompression)
            ' Without a signals object nothing is analyzed; the period used is the one passed in,
            ' not Timeframe.
            If oSignals Is Nothing Then Exit Sub
            AnalyzePC(oPeriod, oDP, lStartRec, lNumRec, oSignals, tSettings)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeException, False)
        End Try
    End Sub

    Public Overrides Sub Plot(ByVal sUniqueID As String, ByVal sName As String, ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal oSymbol As INSSymbol, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByVal oPlot As CSystemPlotExBase, ByVal oDisplaySettings As INSDisplaySettings, ByRef tSettings As TypeAnalyzeSettings)
        Dim sNativeException As String = String.Empty

        Try
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeException, False)
        End Try
    End Sub

    Public Overrides Sub ClickTrack(ByVal nButton As Short, ByVal nShift As Short, ByVal sUniqueID As String, ByVal oDP As CNSDPBase, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tSettings As TypeAnalyzeSettings, ByVal sName As String, ByVal nType As enuTrackType)
        Dim sNativeException As String = String.Empty

        Try
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeException, False)
        End Try
    End Sub

    Public Overrides Sub ClickVote(ByVal nButton As Short, ByVal nShift As Short, ByVal sStrategyID As String, ByVal sBlockID As String, ByVal oDP As CNSDPBase, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As INSSymbol, _
        ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lRec As Integer, ByVal sStrategyPath As String)
        Dim sNativeException As String = String.Empty

        Try
            ' Left button with no shift goes to the assistant, and left button with shift value 1
            ' goes to the vote probe; any other combination does nothing.
            If (nButton = 1) And (nShift = 0) Then
                DoAssistant()
            ElseIf (nButton = 1) And (nShift = 1) Then
                DoVoteProbe()
            End If
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeException, False)
        End Try
    End Sub

#End Region 'Implementation

    '***********************************************************************************************************************
    '*****************************************************  PROPERTIES  ****************************************************
#Region "PROPERTIES"

    ''' <summary>Gets/sets the HigherTimeframesMethod</summary>
    Friend Property HigherTimeframesMethod() As enuHigherTimeframesMethod
        Get
            HigherTimeframesMethod = mnHigherTimeframesMethod
        End Get
        Set(ByVal nHigherTimeframesMethod As enuHigherTimeframesMethod)
            mnHigherTimeframesMethod = nHigherTimeframesMethod
        End Set
    End Property
    ''' <summary>Gets/sets the tolerance after last tick</summary>
    Friend Property ToleranceAfter() As Integer
        Get
            ToleranceAfter = mnToleranceAfter
        End Get
        Set(ByVal nToleranceAfter As Integer)
            mnToleranceAfter = nToleranceAfter
        End Set
    End Property

    ''' <summary>Gets the tolerance before last tick</summary>
    Friend ReadOnly Property ToleranceBefore() As Integer
        Get
            ToleranceBefore = mnToleranceBefore
        End Get
    End Property

    Friend Property SignalsTimeframe() As Integer
        Get
            Return mnSignalsTimeframe
        End Get
        Set(ByVal nValue As Integer)
            mnSignalsTimeframe = nValue
        End Set
    End Property

#End Region 'Properties

    '***********************************************************************************************************************
    '***********************************************  PRIVATE/INTERNAL/PROTECTED  ******************************************
#Region "PRIVATE/INTERNAL/PROTECTED"

    Friend Sub InitUI(ByVal oCtl As ctlBlockConfirmation, ByVal delAddParam As DelegateAddStrategyFinderParameter)
        ' Hands the current settings to the editing control; GetValuesFromUI reads back only the
        ' two tolerances, the method and the percentage.
        oCtl.Initialize(mnToleranceBefore, mnToleranceAfter, mnSignalsTimeframe, mnConfirmMethod, mfConfirmPct, delAddParam)
    End Sub

    Friend Sub GetValuesFromUI(ByVal oCtl As ctlBlockConfirmation)
        Dim oIniBefore As CIni
        Dim oIniAfter As CIni

        oIniBefore = New CIni()
        oIniAfter = New CIni()

        ' Snapshots taken before and after GetValues hold every stored key, so any changed value
        ' makes the block dirty; a block that was already dirty stays dirty.
        SaveINISettings(oIniBefore)
        oCtl.GetValues(mnToleranceBefore, mnToleranceAfter, mnConfirmMethod, mfConfirmPct)
        SaveINISettings(oIniAfter)

        mbDirty = mbDirty Or (oIniAfter.CompareTo(oIniBefore) <> 0)
    End Sub

    Private Sub AnalyzePC(ByVal oPeriod As CPeriod, ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal oSignals As CVotingSignalsBase, ByRef tSettings As TypeAnalyzeSettings)
        Dim i As Integer
        Dim nVoteLineRecs() As Integer
        Dim atPatternInfo() As TypePatternSystemInfo
        Dim anLongScore() As Short
        Dim anShortScore() As Short

        ' Nothing to do when the data source is empty or the range holds no records.
        If ((oDP.NumRec = 0) Or (nNumRec = 0)) Then Exit Sub

        'Get the PC recs
        If (oSignals.ChildSignals(0).VotedSignalsRange(oPeriod.Periodicity, oPeriod.Compression, nStartRec, nNumRec, nVoteLineRecs, atPatternInfo, anLongScore, anShortScore) = 0) Then Exit Sub

        ' Only ever sets bOptimized; it never clears it, so a flag already set elsewhere survives.
        If CStrategyBlockUtils.NeedToOptimize(tSettings, mdSettingsDate, tSettings.bForceFullOptimization) Then tSettings.bOptimized = True

        'Count signals
        Dim nNumSignals As Integer

        'Add the track signals
        If oSignals.HasTracks Then
            If mnHigherTimeframesMethod = enuHigherTimeframesMethod.enuUseCurrentBar Then
                nNumSignals += 1
            Else
                nNumSignals += oSignals.NumTracks(oPeriod.Periodicity, oPeriod.Compression)
            End If
        End If

        'Add the child blocks signals
        For i = 1 To oSignals.NumChildSignals - 1
            'Choose the first Vote
            If oSignals.ChildSignals(i).HasVote Then
                nNumSignals += 1
            Else
                'If no Vote, choose the track
                If oSignals.ChildSignals(i).HasTracks Then
                    nNumSignals += oSignals.ChildSignals(i).NumTracks(oPeriod.Periodicity, oPeriod.Compression)
                End If
            End If
        Next

        Dim unSigIndex As Integer
        Dim nAnalogsConfirmWith()() As Integer
        Dim anSignals() As Integer
        Dim nNumAnalogsConfirmWith() As Integer
        Dim nToleranceBefore() As Integer
        Dim nToleranceAfter() As Integer
        Dim bStopOnExit() As Boolean
        Dim anPeriodicity() As enuPeriodicity
        Dim anCompression() As Short
        Dim anTrackIndex() As Short

        'Init the arrays
        ReDim nAnalogsConfirmWith(nNumSignals - 1)
        ReDim nNumAnalogsConfirmWith(nNumSignals - 1)
        ReDim nToleranceBefore(nNumSignals - 1)
        ReDim nToleranceAfter(nNumSignals - 1)
        ReDim bStopOnExit(nNumSignals - 1)
        ReDim anPeriodicity(nNumSignals - 1)
        ReDim anCompression(nNumSignals - 1)
        ReDim anTrackIndex(nNumSignals - 1)

        Dim tTimeframe As CPeriod
        Dim bProbeNextTimeframe As Boolean

        'Set the signals to analogs
        'Set the track signals
        If oSignals.HasTracks Then
            If mnHigherTimeframesMethod = enuHigherTimeframesMethod.enuUseCurrentBar Then
                ' Track index -1 in this mode means the aligned voted line. The slot is kept only
                ' when at least one signal came back, since GetSignalsToConfirmWith returns -1
                ' when there is none.
                nNumAnalogsConfirmWith(unSigIndex) = GetSignalsToConfirmWith(oDP, oPeriod, -1, nStartRec, nNumRec, oSignals, tSettings, anPeriodicity(unSigIndex), anCompression(unSigIndex), anSignals)
                If nNumAnalogsConfirmWith(unSigIndex) > 0 Then
                    anPeriodicity(unSigIndex) = oPeriod.Periodicity
                    anCompression(unSigIndex) = oPeriod.Compression
                    anTrackIndex(unSigIndex) = -1
                    nAnalogsConfirmWith(unSigIndex) = anSignals
                    nToleranceBefore(unSigIndex) = mnToleranceBefore
                    nToleranceAfter(unSigIndex) = mnToleranceAfter
                    unSigIndex += 1
                End If
            Else
                ' One slot per track of this block, each read for its own data timeframe.
                For i = 0 To oSignals.NumTracks(oPeriod.Periodicity, oPeriod.Compression) - 1
                    nNumAnalogsConfirmWith(unSigIndex) = GetSignalsToConfirmWith(oDP, oPeriod, i, nStartRec, nNumRec, oSignals, tSettings, anPeriodicity(unSigIndex), anCompression(unSigIndex), anSignals)
                    If nNumAnalogsConfirmWith(unSigIndex) > 0 Then
                        ' The cast requires oSignals to be a CVotingSignals; a track that reports
                        ' no timeframe falls back to the analyzed period.
                        tTimeframe = DirectCast(oSignals, CVotingSignals).TrackSignalsDataTimeframe(oPeriod.Periodicity, oPeriod.Compression, i)
                        If Not tTimeframe Is Nothing Then
                            anPeriodicity(unSigIndex) = tTimeframe.Periodicity
                            anCompression(unSigIndex) = tTimeframe.Compression
                        Else
                            anPeriodicity(unSigIndex) = oPeriod.Periodicity
                            anCompression(unSigIndex) = oPeriod.Compression
                        End If
                        anTrackIndex(unSigIndex) = i
                        nAnalogsConfirmWith(unSigIndex) = anSignals
                        ' True when the confirming line's timeframe ranks below the analyzed one:
                        ' a greater analyzed periodicity, or equal periodicity with a larger
                        ' analyzed compression. For example, with the same periodicity, analyzed
                        ' compression 5 and line compression 1 give True, so both tolerances
                        ' become 0 and only the same record can confirm.
                        bProbeNextTimeframe = (oPeriod.Periodicity > anPeriodicity(unSigIndex)) OrElse ((oPeriod.Periodicity = anPeriodicity(unSigIndex)) AndAlso (oPeriod.Compression > anCompression(unSigIndex)))
                        nToleranceBefore(unSigIndex) = TIIf(bProbeNextTimeframe, 0, mnToleranceBefore)
                        nToleranceAfter(unSigIndex) = TIIf(bProbeNextTimeframe, 0, mnToleranceAfter)
                        unSigIndex += 1
                    End If
                Next
            End If
        End If

        'Set the child blocks signals
        For i = 1 To oSignals.NumChildSignals - 1
            'Choose the first Vote
            If oSignals.ChildSignals(i).HasVote Then
                ' In the current-bar mode the call passes oSignals rather than the child, so every
                ' voting child yields the same aligned voted line.
                If mnHigherTimeframesMethod = enuHigherTimeframesMethod.enuUseCurrentBar Then
                    nNumAnalogsConfirmWith(unSigIndex) = GetSignalsToConfirmWith(oDP, oPeriod, -1, nStartRec, nNumRec, oSignals, tSettings, anPeriodicity(unSigIndex), anCompression(unSigIndex), anSignals)
                Else
                    nNumAnalogsConfirmWith(unSigIndex) = GetSignalsToConfirmWith(oDP, oPeriod, -1, nStartRec, nNumRec, oSignals.ChildSignals(i), tSettings, anPeriodicity(unSigIndex), anCompression(unSigIndex), anSignals)
                End If
                If nNumAnalogsConfirmWith(unSigIndex) > 0 Then
                    nAnalogsConfirmWith(unSigIndex) = anSignals
                    ' Voted child lines stop the backward and forward searches at their own exit
                    ' signals; track slots leave this flag False.
                    bStopOnExit(unSigIndex) = True
                    tTimeframe = DirectCast(oSignals.ChildSignals(i), CVotingSignals).VotedSignalsDataTimeframe(oPeriod.Periodicity, oPeriod.Compression)
                    If Not tTimeframe Is Nothing Then
                        anPeriodicity(unSigIndex) = tTimeframe.Periodicity
                        anCompression(unSigIndex) = tTimeframe.Compression
                    Else
                        anPeriodicity(unSigIndex) = oPeriod.Periodicity
                        anCompression(unSigIndex) = oPeriod.Compression
                    End If
                    bProbeNextTimeframe = (oPeriod.Periodicity > anPeriodicity(unSigIndex)) OrElse ((oPeriod.Periodicity = anPeriodicity(unSigIndex)) AndAlso (oPeriod.Compression > anCompression(unSigIndex)))
                    nToleranceBefore(unSigIndex) = TIIf(bProbeNextTimeframe, 0, mnToleranceBefore)
                    nToleranceAfter(unSigIndex) = TIIf(bProbeNextTimeframe, 0, mnToleranceAfter)
                    anTrackIndex(unSigIndex) = -1
                    unSigIndex += 1
                End If
            Else

                'If no Vote, choose the track
                If oSignals.ChildSignals(i).HasTracks Then
                    ' Unlike the branches above, the slot index here advances for every track,
                    ' even when GetSignalsToConfirmWith returned 0 or -1; ConfirmSignals skips
                    ' such slots by their count.
                    For j As Integer = 0 To oSignals.ChildSignals(i).NumTracks(oPeriod.Periodicity, oPeriod.Compression) - 1
                        If mnHigherTimeframesMethod = enuHigherTimeframesMethod.enuUseCurrentBar Then
                            nNumAnalogsConfirmWith(unSigIndex) = GetSignalsToConfirmWith(oDP, oPeriod, j, nStartRec, nNumRec, oSignals, tSettings, anPeriodicity(unSigIndex), anCompression(unSigIndex), anSignals)
                        Else
                            nNumAnalogsConfirmWith(unSigIndex) = GetSignalsToConfirmWith(oDP, oPeriod, j, nStartRec, nNumRec, oSignals.ChildSignals(i), tSettings, anPeriodicity(unSigIndex), anCompression(unSigIndex), anSignals)
                        End If
                        tTimeframe = DirectCast(oSignals.ChildSignals(i), CVotingSignals).TrackSignalsDataTimeframe(oPeriod.Periodicity, oPeriod.Compression, j)
                        If Not tTimeframe Is Nothing Then
                            anPeriodicity(unSigIndex) = tTimeframe.Periodicity
                            anCompression(unSigIndex) = tTimeframe.Compression
                        Else
                            anPeriodicity(unSigIndex) = oPeriod.Periodicity
                            anCompression(unSigIndex) = oPeriod.Compression
                        End If
                        nAnalogsConfirmWith(unSigIndex) = anSignals
                        bProbeNextTimeframe = (oPeriod.Periodicity > anPeriodicity(unSigIndex)) OrElse ((oPeriod.Periodicity = anPeriodicity(unSigIndex)) AndAlso (oPeriod.Compression > anCompression(unSigIndex)))
                        nToleranceBefore(unSigIndex) = TIIf(bProbeNextTimeframe, 0, mnToleranceBefore)
                        nToleranceAfter(unSigIndex) = TIIf(bProbeNextTimeframe, 0, mnToleranceAfter)
                        anTrackIndex(unSigIndex) = j
                        unSigIndex += 1
                    Next
                End If
            End If
        Next

        'Get local AI Info
        Dim nNumAIInfo As Integer
        Dim aoAIInfo() As CAIProbe = Nothing
        ' AI probes attached to the main line for this period; ConfirmSignals keeps only those
        ' whose record ends up confirmed.
        nNumAIInfo = DirectCast(oSignals, CVotingSignals).GetSignalAIInfo(oPeriod.Periodicity, oPeriod.Compression, aoAIInfo)

        'Calculate the confirmed line
        ConfirmSignals(DirectCast(oDP, COTDPBase), DirectCast(oSignals, CVotingSignals), nStartRec, nNumRec, nVoteLineRecs, atPatternInfo, anLongScore, anShortScore, aoAIInfo, nNumAIInfo, nVoteLineRecs, atPatternInfo, aoAIInfo, nNumAIInfo, unSigIndex, nAnalogsConfirmWith, nNumAnalogsConfirmWith, nToleranceBefore, nToleranceAfter, bStopOnExit, anPeriodicity, anCompression, anTrackIndex, mnConfirmMethod, mfConfirmPct)

        'Set the VoteLine
        oSignals.SetVoteLineRange(oPeriod.Periodicity, oPeriod.Compression, nStartRec, nNumRec, nVoteLineRecs, atPatternInfo, anLongScore, anShortScore)

        'Set AI info
        DirectCast(oSignals, CVotingSignals).SetSignalAIInfo(oPeriod.Periodicity, oPeriod.Compression, nNumAIInfo, aoAIInfo)

    End Sub

    ''' <summary>
    ''' Returns the number of signals read into anSignals, or -1 when the current-bar mode finds no
    ''' aligned signals or no voted signals. In that mode nTrack is ignored, and nPeriodicity and
    ''' nCompression are left unset.
    ''' </summary>
    Private Function GetSignalsToConfirmWith(ByVal oDP As CNSDPBase, ByVal oPeriod As CPeriod, ByVal nTrack As Integer, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal oSignals As CVotingSignalsBase, ByVal tSettings As TypeAnalyzeSettings, ByRef nPeriodicity As enuPeriodicity, _
        ByRef nCompression As Short, ByRef anSignals() As Integer) As Integer
        Dim oConfirmingSignals() As CVotingSignalsBase
        Dim oCSig As CVotingSignalsBase
        Dim nNumConfirmingSignals As Integer
        Dim nRes As Integer
        Dim nSig As Integer

        If mnHigherTimeframesMethod = enuHigherTimeframesMethod.enuUseCurrentBar Then
            ' Aligned signals are gathered from oSignals, and each becomes a child of a temporary
            ' signals object sized to their count.
            nNumConfirmingSignals = oSignals.GetAlignedSignals(oConfirmingSignals)

            If nNumConfirmingSignals = 0 Then
                nRes = -1
            Else
                oCSig = New CVotingSignals("Dynamic", True, False, False, nNumConfirmingSignals)
                For nSig = 0 To nNumConfirmingSignals - 1
                    oCSig.ChildSignals(nSig) = oConfirmingSignals(nSig)
                Next

                'Get the latest voted signals
                moVote.Analyze(oDP, oPeriod.Periodicity, oPeriod.Compression, nStartRec, nNumRec, False, tSettings, Nothing, Nothing, oCSig, Nothing, Nothing)

                If oCSig.NumVotedSignals(oPeriod.Periodicity, oPeriod.Compression) = 0 Then
                    nRes = -1
                Else
                    nRes = oCSig.VotedSignalsRange(oPeriod.Periodicity, oPeriod.Compression, nStartRec, nNumRec, anSignals, Nothing, Nothing, Nothing)
                End If
            End If
        Else
            ' A negative nTrack reads the voted line of oSignals; otherwise the given track is
            ' read, and it receives nPeriodicity and nCompression by reference.
            If nTrack < 0 Then
                nRes = oSignals.VotedSignalsRange(oPeriod.Periodicity, oPeriod.Compression, nStartRec, nNumRec, anSignals, Nothing, Nothing, Nothing)
            Else
                nRes = oSignals.TrackSignalsRange(oPeriod.Periodicity, oPeriod.Compression, nTrack, nStartRec, nNumRec, Nothing, False, False, nPeriodicity, nCompression, anSignals, Nothing)
            End If
        End If

        Return nRes
    End Function

    Private Function ConfirmSignals(ByVal oDP As COTDPBase, ByVal oSignals As CVotingSignals, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal anSig() As Integer, ByVal atPatternInfo() As TypePatternSystemInfo, ByVal anLongScore() As Short, ByVal anShortScore() As Short, ByVal aoAIInfo() As CAIProbe, ByVal nNumAIInfo As Integer, _
                                     ByRef anSigDst() As Integer, ByRef atPatternInfoDst() As TypePatternSystemInfo, ByRef aoAIInfoDst() As CAIProbe, ByRef nNumAIInfoDst As Integer, ByVal nNumConfirm As Integer, ByVal anSigWith()() As Integer, ByVal anNumSigWith() As Integer, _
                                     ByVal anToleranceBefore() As Integer, ByVal anToleranceAfter() As Integer, ByVal abStopOnExit() As Boolean, ByVal anPeriodicity() As enuPeriodicity, ByVal anCompression() As Short, ByVal anTrackIndex() As Short, _
                                     ByVal nConfirmMethod As enuConfirmationMethod, ByVal fConfirmPct As Single) As Boolean
        Dim i, j As Integer
        Dim nSig As Integer
        Dim nNewRecLong, nNewRecShort As Integer
        Dim nNumLongsBefore, nNumShortsBefore As Integer
        Dim nNumLongsAfter, nNumShortsAfter As Integer
        Dim bConfirmed As Boolean

        'anSigDst need to be cleared out and have the old buffer overwritten with signals retrieved manually from the voted line
        ReDim anSigDst(nStartRec + nNumRec - 1)
        ReDim atPatternInfoDst(nStartRec + nNumRec - 1)
        nNumAIInfoDst = 0
        ' ReDim to -1 leaves an empty array, to which probes are appended one by one below.
        ReDim aoAIInfoDst(-1)

        'For each record of the DP
        For i = nStartRec To (nStartRec + nNumRec - 1)
            nSig = anSig(i)
            ' Only records holding a main signal are tested.
            If nSig = 0 Then Continue For
            nNumLongsBefore = 0
            nNumShortsBefore = 0
            nNumLongsAfter = 0
            nNumShortsAfter = 0
            nNewRecLong = 0
            nNewRecShort = 0

            'Look down the list of signals to confirm
            For j = 0 To nNumConfirm - 1
                If anNumSigWith(j) > 0 Then
                    FindSignal(i, nStartRec + nNumRec, nSig, anSig, anSigWith(j), anToleranceBefore(j), anToleranceAfter(j), abStopOnExit(j), nNewRecLong, nNewRecShort, nNumLongsBefore, nNumShortsBefore, nNumLongsAfter, nNumShortsAfter)
                End If
            Next

            'Validate with specified type and specified pct
            bConfirmed = False
            ' Before-only counts are tried first, so a signal confirmed by earlier bars stays on
            ' its own record. The length of anSigWith is the slot total used by the all and
            ' percentage rules.
            If ConfirmSignal(nSig, anSigWith.Length, nNumLongsBefore, nNumShortsBefore, nConfirmMethod, fConfirmPct) Then
                'Confirm using signals before
                anSigDst(i) = nSig
                atPatternInfoDst(i) = atPatternInfo(i)
                bConfirmed = True
            ElseIf ConfirmSignal(nSig, anSigWith.Length, nNumLongsBefore + nNumLongsAfter, nNumShortsBefore + nNumShortsAfter, nConfirmMethod, fConfirmPct) Then
                'Confirm using signals before or after
                If modSignals.SigSign(nSig) = enuSigSign.enuLong Then
                    'Long
                    anSigDst(nNewRecLong) = nSig
                    atPatternInfoDst(nNewRecLong) = atPatternInfo(i)
                    ' The score is copied within the caller's score array itself, because arrays
                    ' are references, so AnalyzePC's SetVoteLineRange sees it.
                    anLongScore.SetValue(anLongScore.GetValue(i), nNewRecLong)
                    ' Moving the loop variable makes scanning resume after the new record, so main
                    ' signals between the old and new records are not tested. For example, a
                    ' signal at 10 confirmed forward at 12 is written to 12, and the next record
                    ' tested is 13.
                    i = nNewRecLong
                Else
                    'Short
                    anSigDst(nNewRecShort) = nSig
                    atPatternInfoDst(nNewRecShort) = atPatternInfo(i)
                    anShortScore.SetValue(anShortScore.GetValue(i), nNewRecShort)
                    i = nNewRecShort
                End If
                bConfirmed = True
            End If

            If bConfirmed Then
                ' The probe search uses i, which is the moved record when the signal moved; only
                ' the first probe with that Rec is kept.
                For j = 0 To nNumAIInfo - 1
                    If aoAIInfo(j).Rec = i Then
                        ReDim Preserve aoAIInfoDst(nNumAIInfoDst)
                        aoAIInfoDst(nNumAIInfoDst) = aoAIInfo(j)
                        nNumAIInfoDst += 1
                        Exit For
                    End If
                Next
            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' Returns -1 when the confirming data holds no records. Otherwise it takes the confirming
    ''' data's last date, steps back one trade period in that data's own trade calendar, and counts
    ''' the main data's trade bars between that date and the last date.
    ''' </summary>
    Private Function CalcConfirmationOffset(ByVal oDP As COTDPBase, ByVal oDPConfirm As COTDPBase) As Integer
        Dim nOffset As Integer
        Dim dCDPCLastDate, dMainDPPrevBeginTradeDate As Date

        With oDPConfirm
            If .NumRec <= 0 Then
                nOffset = -1
            Else
                dCDPCLastDate = .Date(.NumRec - 1)
                dMainDPPrevBeginTradeDate = oDPConfirm.TradePeriodPC.PrevTradeDate(dCDPCLastDate)
                nOffset = oDP.TradePeriodPC.NumTradeBarsBetween(dMainDPPrevBeginTradeDate, dCDPCLastDate)
            End If
        End With
        CalcConfirmationOffset = nOffset
    End Function

    ''' <summary>
    ''' Maps a main-data record to a confirming-data record by date. The record's date becomes a
    ''' trade date in the confirming data, is optionally stepped back to the previous trade date so
    ''' that only a completed bar is used, and is then looked up; whatever FindRecordByDate returns
    ''' is passed through unchanged.
    ''' </summary>
    Private Function ConvertDPRecordToConfirmRecord(ByVal nRec As Integer, ByVal oDP As COTDPBase, ByVal oDPConfirm As COTDPBase, ByVal bUsePreviousFullBar As Boolean) As Integer
        Dim dRecordDate As Date
        Dim dTradeDate, dLastKnownDate As Date
        Dim nRecord As Integer

        dRecordDate = oDP.Date(nRec)
        dTradeDate = oDPConfirm.TradePeriodPC.MakeTradeDate(dRecordDate)

        'Get the previous tick, which is always known
        If bUsePreviousFullBar Then
            dLastKnownDate = oDPConfirm.TradePeriodPC.PrevTradeDate(dTradeDate)
        Else
            dLastKnownDate = dTradeDate
        End If

        'Use the match of this date, rather than the actual current date
        nRecord = oDPConfirm.FindRecordByDate(dLastKnownDate)

        Return nRecord
    End Function

    ''' <summary>
    ''' Any passes with at least one confirming signal on the signal's side. All passes when that
    ''' side's count equals nTotalConfirm, so with nTotalConfirm 0 it holds because 0 equals 0. A
    ''' signal with no sign fails every rule.
    ''' </summary>
    Private Function ConfirmSignal(ByVal nSig As Integer, ByVal nTotalConfirm As Integer, ByVal nNumLongs As Integer, ByVal nNumShorts As Integer, ByVal nMethod As enuConfirmationMethod, ByVal fPercent As Single) As Boolean
        Dim nSigSign As enuSigSign
        Dim fLongsPct, fShortsPct As Double

        nSigSign = modSignals.SigSign(nSig)

        Select Case nMethod
            Case enuConfirmationMethod.enuAny
                If ((nSigSign = enuSigSign.enuLong) And (nNumLongs > 0)) Or ((nSigSign = enuSigSign.enuShort) And (nNumShorts > 0)) Then
                    Return True
                End If

            Case enuConfirmationMethod.enuAll
                If ((nSigSign = enuSigSign.enuLong) And (nNumLongs = nTotalConfirm)) Or ((nSigSign = enuSigSign.enuShort) And (nNumShorts = nTotalConfirm)) Then
                    Return True
                End If

            Case enuConfirmationMethod.enuPercentage
                ' Division is done in Double. For example, with 5 slots, 3 longs, 1 short and 0.6,
                ' a long gives 0.6 against 0.2 and meets 0.6, so it passes. With nTotalConfirm 0,
                ' 0/0 is NaN and every comparison is False.
                fLongsPct = CDbl(nNumLongs) / nTotalConfirm
                fShortsPct = CDbl(nNumShorts) / nTotalConfirm
                If nSigSign = enuSigSign.enuLong Then
                    If (fLongsPct > fShortsPct) And (fLongsPct >= fPercent) Then Return True
                ElseIf nSigSign = enuSigSign.enuShort Then
                    If (fShortsPct > fLongsPct) And (fShortsPct >= fPercent) Then Return True
                End If
        End Select

        Return False
    End Function

    Private Sub FindSignal(ByVal nRec As Integer, ByVal nNumRec As Integer, ByVal nSig As Integer, ByVal anMainSig() As Integer, ByVal anSig() As Integer, ByVal nToleranceBefore As Integer, ByVal nToleranceAfter As Integer, ByVal bStopOnExit As Boolean, ByRef nSigRecLong As Integer, ByRef nSigRecShort As Integer, _
        ByRef nNumLongsBefore As Integer, ByRef nNumShortsBefore As Integer, ByRef nNumLongsAfter As Integer, ByRef nNumShortsAfter As Integer)
        Dim bFoundSignalLongBefore, bFoundSignalShortBefore As Boolean
        Dim nSigSign As enuSigSign
        Dim nStartRec, nEndRec, i As Integer
        Dim nSigSignConfirm As enuSigSign

        ' Counts at most one confirming signal before nRec and one after it from a single
        ' confirming line, adding to the caller's running totals. Here nNumRec is the exclusive
        ' end index of the range, not a count. The backward window is clamped at record 0.
        nStartRec = nRec - nToleranceBefore
        If nStartRec < 0 Then
            nStartRec = 0
        End If

        'Check before
        nSigSignConfirm = modSignals.SigSign(nSig)
        ' Scans from nRec itself back to the window start. A main exit signal, or a main signal of
        ' the opposite side, ends the search. The first long or short in the confirming line is
        ' counted, whichever side it is, and also ends it. For example, nRec 10 with tolerance 2
        ' scans 10, 9 and 8.
        For i = nRec To nStartRec Step -1
            ' With Option Strict off, any nonzero integer tests as True.
            If anMainSig(i) Then
                nSigSign = modSignals.SigSign(anMainSig(i))
                If nSigSign = enuSigSign.enuNone Then
                    'Check main tool exit signals
                    If IsExitSignal(anMainSig(i)) Then Exit For
                Else
                    'Check if the sign has changed
                    If nSigSign <> nSigSignConfirm Then Exit For
                End If
            End If

            'Check for a valid signal confirm
            If anSig(i) Then
                nSigSign = modSignals.SigSign(anSig(i))
                If nSigSign = enuSigSign.enuLong Then
                    nNumLongsBefore += 1
                    bFoundSignalLongBefore = True
                    Exit For
                ElseIf nSigSign = enuSigSign.enuShort Then
                    nNumShortsBefore += 1
                    bFoundSignalShortBefore = True
                    Exit For
                ElseIf bStopOnExit Then
                    ' Exit signals in the confirming line end the search only for lines with
                    ' bStopOnExit set.
                    If IsExitSignal(anSig(i)) Then Exit For
                End If
            End If
        Next

        'Check after
        nEndRec = nRec + nToleranceAfter
        If nEndRec > nNumRec - 1 Then nEndRec = nNumRec - 1

        'Check for a valid signal confirms a new one
        For i = nRec + 1 To nEndRec
            If anMainSig(i) Then
                nSigSign = modSignals.SigSign(anMainSig(i))
                If nSigSign = enuSigSign.enuNone Then
                    'If main tool has an exit signal, we can´t take the signal
                    'When having VoteBoth or protected reversals we should stopOnExit is set to false 
                    'then we can detect a new reversal directly once detected and wait for it
                    If IsExitSignal(anMainSig(i)) Then Exit For
                Else
                    'Check trend change
                    If nSigSign <> nSigSignConfirm Then
                        ' An opposite-side main signal after nRec returns at once and leaves this
                        ' line's after counts unchanged.
                        Return
                    End If
                End If
            End If

            If anSig(i) Then
                nSigSign = SigSign(anSig(i))
                If nSigSign = enuSigSign.enuLong Then
                    ' A line already counted before nRec on this side is not counted again after
                    ' it; a short found before does not block a long found after.
                    If bFoundSignalLongBefore Then Exit For
                    nNumLongsAfter += 1
                    ' The count is kept even when another line already set a later record.
                    ' nSigRecLong only moves forward, so it ends at the latest forward record
                    ' found across all lines.
                    If i <= nSigRecLong Then Exit For
                    nSigRecLong = i
                    Return
                ElseIf nSigSign = enuSigSign.enuShort Then
                    If bFoundSignalShortBefore Then Exit For
                    nNumShortsAfter += 1
                    If i <= nSigRecShort Then Exit For
                    nSigRecShort = i
                    Return
                ElseIf bStopOnExit Then
                    If IsExitSignal(anSig(i)) Then Exit For
                End If
            End If
        Next
    End Sub

    Function IsExitSignal(ByVal nSig As Integer) As Boolean
        Dim nASig As Integer
        Dim sNativeException As String = String.Empty

        Try
            ' A signal counts as an exit when the bits of mask 496 are partly but not fully set,
            ' or when the bit of value 4 is set. For example, 16 gives 16 And 496 = 16, which is
            ' neither 0 nor 496, so True. 496 gives the full mask with bit 4 clear, so False.
            nASig = nSig And 496
            Return ((nASig <> 0) And (nASig <> 496)) Or ((nSig And 4) <> 0)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeException, False)
        End Try
    End Function

    ''' <summary>
    ''' Writes every stored setting under General, including the settings date. The same routine
    ''' serves saving, serialization and the before and after snapshots in GetValuesFromUI, so a key
    ''' added here affects all three.
    ''' </summary>
    Friend Sub SaveINISettings(ByVal oIni As CIni)
        oIni.SaveData("General", "ToleranceBefore", mnToleranceBefore)
        oIni.SaveData("General", "ToleranceAfter", mnToleranceAfter)
        ' The enum is stored as its integer value.
        oIni.SaveData("General", "ConfirmMethod", CInt(mnConfirmMethod))
        oIni.SaveData("General", "ConfirmPct", mfConfirmPct)

        oIni.SaveData("General", "SettingsDate", mdSettingsDate)
    End Sub

    ''' <summary>
    ''' Reads the same keys with defaults; the default date is the sentinel that LoadSettings
    ''' replaces with the current time.
    ''' </summary>
    Private Sub ApplySettings(ByVal oIni As CIni)
        mnToleranceBefore = oIni.LoadData("General", "ToleranceBefore", 1)
        mnToleranceAfter = oIni.LoadData("General", "ToleranceAfter", 1)
        mnConfirmMethod = oIni.LoadData("General", "ConfirmMethod", enuConfirmationMethod.enuAny)
        mfConfirmPct = oIni.LoadData("General", "ConfirmPct", 0.6F)

        mdSettingsDate = oIni.LoadData("General", "SettingsDate", New Date(621355968000000000))
    End Sub

    Private Sub DoAssistant()
    End Sub

    Private Sub DoVoteProbe()
    End Sub

    Friend Sub SetupVoteProbe(ByRef oConfirmationProbe As ctlBlockConfirmationProbe, ByVal oSignals As CVotingSignalsBase, ByVal dBTEndDate As Date, ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByRef nLookBack As Integer, ByRef nLookAhead As Integer)
        Dim tPeriod As New CPeriod(oDP.Periodicity, oDP.Compression)
        ' The look-back and look-ahead returned to the caller are the two tolerances, and the
        ' probe control receives them together with the method, the percentage and the data's own
        ' period.
        nLookBack = mnToleranceBefore
        nLookAhead = mnToleranceAfter
        oConfirmationProbe.SetupVoteProbe(oDP, oSignals, dBTEndDate, nRec, tPeriod, mnToleranceBefore, mnToleranceAfter, mnConfirmMethod, mfConfirmPct)
    End Sub

#End Region

    ''' <summary>
    ''' SaveINISettings stores these values as integers, so saved strategies depend on the numbers
    ''' staying the same.
    ''' </summary>
    Public Enum enuConfirmationMethod As Integer
        enuAny = 0
        enuAll = 1
        enuPercentage = 2
    End Enum

End Class
