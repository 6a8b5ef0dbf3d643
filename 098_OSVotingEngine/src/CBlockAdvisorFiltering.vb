' Filters a strategy's voted trade signals by how strongly the contributing advisors agree with
' each signal. Analyze hands over to AnalyzePC, which collects each advisor's signals and trade
' statistics through AddSignalsToCalc and recomputes the statistics with CalcStatistics where they
' are empty. FindBestRatings then turns them into ratings, and CalcAdvisorRating turns the ratings
' into a 1 to 99 score per bar. Signals whose score falls below a fixed cutoff, or below a cutoff
' found by OptimizeAdvisor and Optimizator and cached in the results, are zeroed and written back.
' All stored settings go through one CIni "General" section via ApplySettings and SaveINISettings,
' which file loading, saving, serialization, SetBlocks and the edit dialog share. mbDirty and
' mdSettingsDate record changes, and the date is handed to NeedToOptimize.
Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports System.Math
Imports EldeLin
Imports OSGraphs
Imports WelmeLor
Imports OSLanguage
Imports OSUtility
Imports dao
Imports System.Data.OleDb
Imports C1.Win.C1TrueDBGrid
Imports System.Runtime.Serialization
Imports System.Runtime.InteropServices

''' <summary>
''' Serialization stores no fields directly; the whole state travels as one CIni built by
''' SaveINISettings and read back by ApplySettings.
''' </summary>
<Serializable()> Public Class CBlockAdvisorFiltering
    Inherits EldeLin.CStrategyBlockBase
    Implements ISerializable

    'Filter paramters
    Friend Enum enuCutoffType
        ''' <summary>
        ''' The cutoff is searched by OptimizeAdvisor and cached in the results store under an
        ''' "OptAdvisor" key.
        ''' </summary>
        enuOptimized = 0
        ''' <summary>
        ''' The cutoff is mnMinAdvisor, and AnalyzePC zeroes any signal whose score is below it.
        ''' </summary>
        enuFixed = 1
        ''' <summary>
        ''' AnalyzePC does not recalculate scores in this mode, no signal is zeroed, and the voted
        ''' statistics record mnMinAdvisor as the cutoff.
        ''' </summary>
        enuAIScore = 2
    End Enum

    ''' <summary>
    ''' When this is enuBestScore, AnalyzePC skips the rating calculation and takes each signal's
    ''' score straight from the stored long or short score arrays.
    ''' </summary>
    Private mnVoteMethod As CBlockVoting.enuVoteMethod
    ''' <summary>
    ''' Fixed cutoff score, loaded with default 0. With cutoff 0 and scores from CalcAdvisorRating,
    ''' which are at least 1, nothing is filtered, which is why NoOptimization treats that case as
    ''' having nothing to tune.
    ''' </summary>
    Private mnMinAdvisor As Integer
    ''' <summary>
    ''' Last optimized cutoff, either loaded from oResult or produced by OptimizeAdvisor. It is set
    ''' to 100 when there is no optimization interval, which removes every score CalcAdvisorRating
    ''' can produce because those stop at 99.
    ''' </summary>
    Private mfMinOptAdvisor As Single
    ''' <summary>
    ''' Passed to GetSignal when reading each advisor's signal at a bar, and used in the score
    ''' transform of CalcAdvisorRating. It is only set through the Tolerance property, not by
    ''' ApplySettings.
    ''' </summary>
    Private mnTolerance As Integer
    ''' <summary>
    ''' Chosen among enuCutoffType values; when no CutoffType key is stored, ApplySettings derives
    ''' it from the older OptimizeAdvisor flag.
    ''' </summary>
    Private mnCutoffType As enuCutoffType
    ''' <summary>
    ''' Metric handed to the optimizer and the probe. LoadSettings resets it in the store to hit
    ''' rate if it holds anything other than hit rate, APR, net profit or average per trade.
    ''' </summary>
    Private mnOptimizeBy As enuCalculationType
    ''' <summary>
    ''' One of the two candidate stops; SetParameters picks it when Performance is nonzero and sets
    ''' its Term from the NumBars parameter.
    ''' </summary>
    Private moStopNBar As EldeLin.CStopBase
    ''' <summary>
    ''' The other candidate stop; SetParameters picks it when Performance is 0 and sets its Term
    ''' from the Term parameter.
    ''' </summary>
    Private moStopNPP As EldeLin.CStopBase
    Private mbReversingSignals As Boolean
    ''' <summary>
    ''' Stops applied in CalcStatistics and passed to the optimizer. ApplySettings passes it to
    ''' ctlOptimizationMetrics.LoadSettings, and SetParameters replaces it with a fresh CBlockStops
    ''' holding only the chosen stop.
    ''' </summary>
    Private moStops As CBlockStops

    ''' <summary>
    ''' A new block has the settings LoadSettings gives when nothing is stored: a fixed cutoff of
    ''' 0, and the default stops and optimisation metric.
    ''' </summary>
    Public Sub New()
        ApplySettings(New OSUtility.CIni)
        ' Starting dirty makes the first SaveSettings stamp a new settings date.
        mbDirty = True
    End Sub

    ' Constructor for deserialization
    'MOD 6/23/2011 - added this support
    Protected Sub New(ByVal oData As System.Runtime.Serialization.SerializationInfo, ByVal oContext As System.Runtime.Serialization.StreamingContext)
        Dim oIni As OSUtility.CIni

        ' The key "oIni" must match the one written in GetObjectData.
        oIni = DirectCast(oData.GetValue("oIni", GetType(OSUtility.CIni)), OSUtility.CIni)
        ApplySettings(oIni)
        mbDirty = True
        ' A deserialized block gets the current time as its settings date, overriding the stored
        ' date that ApplySettings just read. NeedToOptimize therefore sees it as freshly changed.
        mdSettingsDate = VB.Now
    End Sub

    ' Implementation of GetObjectData for serialization
    'MOD 6/23/2011 - added this support
    <System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.Demand, _
      SerializationFormatter:=True)> _
    Protected Sub GetObjectData(ByVal oData As System.Runtime.Serialization.SerializationInfo, ByVal oContext As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
        ' An in-memory CIni with no file, filled by the same SaveINISettings used for real saves,
        ' so the serialized keys match the stored ones.
        Dim oINI As New OSUtility.CIni

        SaveINISettings(oINI)
        oData.AddValue("oIni", oINI, GetType(OSUtility.CIni))
    End Sub

    ''' <summary>
    ''' Not persisted: neither SaveINISettings nor ApplySettings touches mnTolerance.
    ''' </summary>
    Friend Property Tolerance() As Integer
        Get
            Tolerance = mnTolerance
        End Get
        Set(ByVal Value As Integer)
            mnTolerance = Value
        End Set
    End Property

    ''' <summary>
    ''' Not persisted either; the value lives only in the field set through this property.
    ''' </summary>
    Friend Property VoteMethod() As CBlockVoting.enuVoteMethod
        Get
            Return mnVoteMethod
        End Get
        Set(ByVal Value As CBlockVoting.enuVoteMethod)
            mnVoteMethod = Value
        End Set
    End Property

    Public Overrides Function Name() As String

        Dim sNativeInfo As String = String.Empty

        ' Same pattern throughout: the When clause calls FilterNativeException, which fills
        ' sNativeInfo before the catch runs. Only exceptions it accepts are caught, and those are
        ' logged and swallowed, so the member returns its default value.
        Try
            Name = "Advisor Filtering"
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    Public Overrides Function Description() As String

        Dim sNativeInfo As String = String.Empty

        Try
            Description = "Filter the signals using advisor ratings"
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    Public Overrides Function LongDescription() As String

        Dim sNativeInfo As String = String.Empty

        Try
            LongDescription = "Filter the signals using the advisor ratings and specific cutoff values"
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    Public Overrides ReadOnly Property Symbol() As String
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                Symbol = ""
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get
    End Property

    Public Overrides ReadOnly Property Timeframe() As Integer
        Get
            ' Either 0 for flexible (determined by parent)
            ' or a specific periodicity member

            Dim sNativeInfo As String = String.Empty

            Try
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
                HasTracks = False
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get
    End Property

    Public Overrides ReadOnly Property HasVote() As Boolean
        Get
            ' If both HasTracks and HasVote return True for a strategy block,
            ' the system will favor producing votes instead of tracks.

            Dim sNativeInfo As String = String.Empty

            Try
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

    ''' <summary>
    ''' Delegates to the full overload with no DAO database or OleDb connection, so sStrategyPath
    ''' becomes the settings file.
    ''' </summary>
    Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String)

        Dim sNativeInfo As String = String.Empty

        Try
            LoadSettings(sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, Nothing, Nothing)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

    ' Load the required settings from the INI file
    ' Use msUniqueID as the section name
    Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String, ByVal oDB As dao.Database, ByVal oADOConn As OleDbConnection)

        Dim sNativeInfo As String = String.Empty

        Try
            Dim eOptimizeBy As enuCalculationType
            Dim oINI As OSUtility.CIni
            Dim sFilePath As String

            ' With a DAO database, its Name serves as the file path for both the progress text and
            ' the CIni.
            If oDB Is Nothing Then sFilePath = sStrategyPath Else sFilePath = oDB.Name
            goProcess.ProcessMajor = TL("Loading: %1: %2", IO.Path.GetFileNameWithoutExtension(sFilePath), msUniqueID)

            ' The section is this block's msUniqueID, so several blocks of the same kind in one
            ' strategy keep separate settings.
            oINI = New OSUtility.CIni(sFilePath, msUniqueID, sStrategyPassWord, oDB)
            'bugfix 3444 fixing bug 3385 where this mysteriously got set to "offline" mode.
            eOptimizeBy = oINI.LoadData("General", "OptimizeBy", enuCalculationType.enuCalculationTypeHitRate)
            ' The four accepted types pass through unchanged; any other stored value is replaced
            ' in the store with hit rate before ApplySettings runs.
            Select Case eOptimizeBy 'legacy stored these values differently
                Case enuCalculationType.enuCalculationTypeHitRate, enuCalculationType.enuCalculationTypeAPR, enuCalculationType.enuCalculationTypeNetProfit, enuCalculationType.enuCalculationTypeAvgPerTrade
                Case Else 'in case it's set to something weird, set it to default

                    'bugfix 3598
                    oINI.SaveData("General", "OptimizeBy", enuCalculationType.enuCalculationTypeHitRate)
            End Select
            'end fix3444

            ApplySettings(oINI)
            ' #1/1/1970# is the default ApplySettings uses when no SettingsDate is stored. A block
            ' loaded for the first time gets the current time, which is written back at once so
            ' later loads keep it.
            If mdSettingsDate = #1/1/1970# Then
                mdSettingsDate = VB.Now
                oINI.SaveData("General", "SettingsDate", mdSettingsDate)
            End If
            oINI.Dispose()
            ' The fields now match the store, so nothing needs saving.
            mbDirty = False
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

    Public Overrides Sub SaveSettings(ByVal sPath As String, ByVal bReSave As Boolean)

        Dim sNativeInfo As String = String.Empty

        Try
            Dim osINI As CIni

            ' Opened with path and section only, without a password or database, unlike the CIni
            ' in LoadSettings.
            osINI = New CIni(sPath, msUniqueID)
            goProcess.ProcessMajor = TL("Saving: %1: %2", IO.Path.GetFileNameWithoutExtension(sPath), msUniqueID)
            ' The date only moves when something changed since the last load or save, so saving
            ' unchanged settings leaves the date NeedToOptimize compares against as it was.
            If mbDirty Then mdSettingsDate = VB.Now
            SaveINISettings(osINI)
            mbDirty = False
            osINI.Dispose()
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

    Overloads Public Overrides Function EditSettings(ByVal sProfileName As String, ByVal sStrategyPath As String, ByVal delAddBlock As EldeLin.CStrategyBlockBase.DelegateAddStrategyMakerBlock) As Boolean

        Dim sNativeInfo As String = String.Empty

        Try
            ' The dialog is opened without the parameter and block delegates.
            EditSettings = EditSettingsEx(sProfileName, sStrategyPath, Nothing, Nothing)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function



    Overloads Public Overrides Function EditSettingsEx(ByVal sProfileName As String, ByVal sPath As String, ByVal delAddParam As EldeLin.CStrategyBlockBase.DelegateAddStrategyFinderParameter, ByVal delAddBlock As EldeLin.CStrategyBlockBase.DelegateAddStrategyMakerBlock) As Boolean

        Dim sNativeInfo As String = String.Empty

        Try
            Dim oForm As frmBlockAdvisorFiltering
            Dim bSettingsChanged As Boolean

            oForm = New frmBlockAdvisorFiltering
            ' Loads the current fields into the dialog's control before it is shown.
            InitUI(oForm.ctlAdvisorFiltering1, delAddParam)

            ' Only OK copies values back; Cancel leaves every field untouched. The result is True
            ' on OK even if nothing was edited, while mbDirty reflects actual changes through
            ' GetValuesFromUI.
            bSettingsChanged = oForm.ShowDialog = Windows.Forms.DialogResult.OK
            If bSettingsChanged Then GetValuesFromUI(oForm.ctlAdvisorFiltering1)

            oForm.Dispose()

            EditSettingsEx = bSettingsChanged
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    Public Overrides Sub DeleteSettings(ByVal sPath As String)

        Dim sNativeInfo As String = String.Empty
        Dim oConn As CADOConnection = Nothing

        Try

            ' Treats the file as a Jet database in which each block's settings form a table named
            ' after its msUniqueID.
            oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sPath)
            oConn.Open()
            If oConn.TableExists(msUniqueID) Then
                ' Closing brackets in the id are doubled, so an id such as a]b still forms one
                ' bracketed table name.
                oConn.ExecuteNonQuery("DROP TABLE [" & Replace(msUniqueID, "]", "]]") & "]")
            End If
            oConn.Close()
            oConn.Dispose()
            oConn = Nothing
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally
            ' Only reached with a live connection when an error skipped the normal close; on
            ' success oConn is already Nothing.
            If Not oConn Is Nothing Then oConn.Dispose()
        End Try

    End Sub

    Public Overrides Sub SetTimeFrames(ByVal nNumPCs As Short, ByRef anPeriodicity() As EldeLin.enuPeriodicity, ByRef anCompression() As Short)

        Dim sNativeInfo As String = String.Empty

        Try
            Dim i As Integer
            Dim oPeriod As CPeriod

            ' Keys are CPeriod objects ordered by a CPeriod comparer, with capacity nNumPCs. A
            ' periodicity and compression pair the comparer treats as already present makes Add
            ' throw, which lands in the catch.
            mcolTimeframes = New SortedList(New CPeriod, nNumPCs)

            For i = 0 To nNumPCs - 1
                ' GetValue is used on the ByRef arrays, so both must hold at least nNumPCs
                ' entries.
                oPeriod = New CPeriod(CType(anPeriodicity.GetValue(i), EldeLin.enuPeriodicity), CShort(anCompression.GetValue(i)))
                mcolTimeframes.Add(oPeriod, oPeriod)
            Next i
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

    Public Overrides Sub GetParameterList(ByVal colList As SortedList)

        Dim sNativeInfo As String = String.Empty

        Try
            ' These names are the keys SetParameters looks for. All are declared Single except
            ' ReversingSignal, and SetParameters converts them to Integer or enums.
            colList.Add("MinAdvisor", EldeLin.enuFieldType.enuFieldTypeSingle)
            colList.Add("CutoffType", EldeLin.enuFieldType.enuFieldTypeSingle)
            colList.Add("Performance", EldeLin.enuFieldType.enuFieldTypeSingle)
            colList.Add("OptimizeBy", EldeLin.enuFieldType.enuFieldTypeSingle)
            colList.Add("Term", EldeLin.enuFieldType.enuFieldTypeSingle)
            colList.Add("NumBars", EldeLin.enuFieldType.enuFieldTypeSingle)
            colList.Add("ReversingSignal", EldeLin.enuFieldType.enuFieldTypeBoolean)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

    Public Overrides Sub SetParameters(ByVal colList As SortedList, ByVal bResetTraining As Boolean)

        Dim sNativeInfo As String = String.Empty

        Try
            ' Every key is optional; a parameter missing from colList keeps the block's current
            ' value.
            If colList.Contains("MinAdvisor") Then
                ' CInt rounds the Single, so 54.6 becomes 55 and 54.5 becomes 54 under banker's
                ' rounding.
                mnMinAdvisor = CInt(colList("MinAdvisor"))
            End If

            If colList.Contains("CutoffType") Then
                mnCutoffType = CType(colList("CutoffType"), enuCutoffType)
            End If

            If colList.Contains("OptimizeBy") Then
                mnOptimizeBy = CType(colList("OptimizeBy"), enuCalculationType)
            End If

            If colList.Contains("Term") Then
                ' Term goes to the NPP stop and NumBars, also cast to enuTerm, goes to the NBar
                ' stop; a missing stop is skipped silently.
                If Not moStopNPP Is Nothing Then moStopNPP.Term = CType(colList("Term"), enuTerm)
            End If

            If colList.Contains("NumBars") Then
                If Not moStopNBar Is Nothing Then moStopNBar.Term = CType(colList("NumBars"), enuTerm)
            End If

            ' Performance 0 selects the NPP stop, and any other value selects the NBar stop. If
            ' the selected stop is Nothing, moStops keeps its previous contents.
            If colList.Contains("Performance") Then
                If CType(colList("Performance"), Integer) = 0 Then
                    If Not moStopNPP Is Nothing Then
                        moStops = New CBlockStops
                        moStops.AddStop(moStopNPP)
                    End If
                Else
                    If Not moStopNBar Is Nothing Then
                        moStops = New CBlockStops
                        moStops.AddStop(moStopNBar)
                    End If
                End If
            End If

            If colList.Contains("ReversingSignal") Then mbReversingSignals = CBool(colList("ReversingSignal"))
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

    Public Overrides Sub SetBlocks(ByVal sBaseStrategy As String, ByVal asBaseUniqueID As String(), ByVal asStrategy As String(), ByVal asUniqueID As String(), ByVal nIndex As Integer, ByVal bSaveSettings As Boolean)

        Dim sNativeInfo As String = String.Empty

        Try
            Dim sStrategy As String
            Dim sUniqueID As String
            Dim sStrategyPath As String
            Dim oIni As CIni

            ' With no strategy list, the settings come from the base strategy and only the id is
            ' taken by nIndex; otherwise both come from the lists at nIndex.
            If asStrategy Is Nothing Then
                sStrategy = sBaseStrategy
                sUniqueID = asBaseUniqueID(nIndex)
            Else
                sStrategy = asStrategy(nIndex)
                sUniqueID = asUniqueID(nIndex)
            End If

            ' The strategy file is looked for under UserAppPath\Strategies with an .ots extension
            ' and is read without a password or database.
            sStrategyPath = UserAppPath & "\Strategies\" & sStrategy & ".ots"
            oIni = New CIni(sStrategyPath, sUniqueID, "", Nothing)
            ApplySettings(oIni)
            oIni.Dispose()

            If bSaveSettings Then
                sStrategyPath = UserAppPath & "\Strategies\" & sBaseStrategy & ".ots"
                ' The base strategy's existing table for this block is dropped first, so the save
                ' recreates it from the settings just applied.
                DeleteSettings(sStrategyPath)
                SaveSettings(sStrategyPath, True)
            End If
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

    Public Overrides Sub Analyze(ByVal oDP As CNSDPBase, ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal bOptimize As Boolean, ByRef tSettings As EldeLin.TypeAnalyzeSettings, ByVal oSymbol As EldeLin.INSSymbol, ByVal oResult As EldeLin.CVotingResultBase, ByRef oSignals As EldeLin.CVotingSignalsBase, ByRef anScoreLong() As Short, ByRef anScoreShort() As Short)

        ' oSignals are for this object only, but the parent's votes are visible when this block is contained in another one.

        Dim sNativeInfo As String = String.Empty

        Try
            Dim oPeriod As CPeriod

            ' Only the timeframe is wrapped here; AnalyzePC reads its own signal and score arrays,
            ' so the anScoreLong and anScoreShort parameters are not used.
            oPeriod = New CPeriod(nPeriodicity, nCompression)
            AnalyzePC(oSignals, oPeriod, oDP, oSymbol, oResult, bOptimize, lStartRec, lNumRec, tSettings)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

    Public Overrides Sub Plot(ByVal sUniqueID As String, ByVal sName As String, ByVal oDP As CNSDPBase, ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal oSymbol As INSSymbol, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByVal oPlot As EldeLin.CSystemPlotExBase, ByVal oDisplaySettings As INSDisplaySettings, ByRef tSettings As TypeAnalyzeSettings)

        Dim sNativeInfo As String = String.Empty

    End Sub

    Public Overrides Sub ClickTrack(ByVal nButton As Short, ByVal nShift As Short, ByVal sUniqueID As String, ByVal oDP As CNSDPBase, ByVal oResult As EldeLin.CVotingResultBase, ByVal oSignals As EldeLin.CVotingSignalsBase, ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short, ByRef tSettings As EldeLin.TypeAnalyzeSettings, ByVal sName As String, ByVal nType As EldeLin.enuTrackType)

        Dim sNativeInfo As String = String.Empty

    End Sub

    Public Overrides Sub ClickVote(ByVal nButton As Short, ByVal nShift As Short, ByVal sStrategyID As String, ByVal sBlockID As String, ByVal oDP As CNSDPBase, ByVal oResult As EldeLin.CVotingResultBase, ByVal oSignals As EldeLin.CVotingSignalsBase, ByRef tSettings As EldeLin.TypeAnalyzeSettings, ByVal oSymbol As EldeLin.INSSymbol, ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short, ByVal lRec As Integer, ByVal sStrategyPath As String)

        Dim sNativeInfo As String = String.Empty

    End Sub

    Public Overrides Function NoOptimization() As Boolean

        Dim sNativeInfo As String = String.Empty

        Try
            ' And binds tighter than OrElse, so this means AIScore, or Fixed with a cutoff of 0.
            ' For example, Fixed with 30 gives False, and Optimized always gives False.
            NoOptimization = (mnCutoffType = enuCutoffType.enuAIScore OrElse mnCutoffType = enuCutoffType.enuFixed And mnMinAdvisor = 0)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function


    Friend Sub InitUI(ByVal oCtl As ctlAdvisorFiltering, ByVal delAddparam As DelegateAddStrategyFinderParameter)

        ' Hands the current fields to the control, along with the delegate it may use to register
        ' parameters.
        oCtl.Initialize(mnMinAdvisor, mnCutoffType, moStopNBar, moStopNPP, mbReversingSignals, mnOptimizeBy, delAddparam)

    End Sub

    Friend Sub GetValuesFromUI(ByVal oCtl As ctlAdvisorFiltering)

        Dim osINIOld As New CIni
        Dim osININew As New CIni

        ' Takes snapshots before and after the control writes back, so mbDirty is set only when a
        ' stored value actually differs. Or keeps any earlier dirty state.
        SaveINISettings(osINIOld)
        oCtl.GetValues(mnMinAdvisor, mnCutoffType, moStopNBar, moStopNPP, mbReversingSignals, mnOptimizeBy)
        SaveINISettings(osININew)
        mbDirty = mbDirty Or osININew.CompareTo(osINIOld) <> 0
    End Sub

    Friend Sub SaveINISettings(ByVal oIni As CIni)

        oIni.SaveData("General", "MinAdvisor", mnMinAdvisor)
        oIni.SaveData("General", "CutoffType", mnCutoffType)
        ' Stops, the reversing flag and the metric are written by
        ' ctlOptimizationMetrics.SaveSettings, which must stay paired with the LoadSettings call
        ' in ApplySettings.
        ctlOptimizationMetrics.SaveSettings(oIni, moStopNBar, moStopNPP, mbReversingSignals, mnOptimizeBy)

        ' Stored along with the rest so that a later load, a deserialized copy or a snapshot
        ' comparison sees the same date.
        oIni.SaveData("General", "SettingsDate", mdSettingsDate)
    End Sub

    Private Sub ApplySettings(ByVal oIni As CIni)

        Dim bOptimizeAdvisor As Boolean

        mnMinAdvisor = oIni.LoadData("General", "MinAdvisor", 0)
        ' OptimizeAdvisor is only read as a fallback: when CutoffType is absent, True maps to
        ' enuOptimized and False to enuFixed. SaveINISettings never writes this key.
        bOptimizeAdvisor = oIni.LoadData("General", "OptimizeAdvisor", False)
        mnCutoffType = CType(oIni.LoadData("General", "CutoffType", CInt(IIf(bOptimizeAdvisor, enuCutoffType.enuOptimized, enuCutoffType.enuFixed))), enuCutoffType)
        ' Hit rate is the default metric when none is stored.
        ctlOptimizationMetrics.LoadSettings(oIni, moStops, moStopNBar, moStopNPP, False, mbReversingSignals, True, mnOptimizeBy, enuCalculationType.enuCalculationTypeHitRate)
        ' The 1/1/1970 default signals a never-stamped block, which LoadSettings then stamps.
        mdSettingsDate = oIni.LoadData("General", "SettingsDate", #1/1/1970#)

    End Sub

    ''' <summary>
    ''' One entry per contributing advisor. It holds the advisor's signal array, the long and short
    ''' trade counts and APR used by FindBestRatings, and the rating computed from them. bCalcStats
    ''' marks entries whose statistics CalcStatistics must recompute.
    ''' </summary>
    Private Structure TypeCalcData
        Dim anSig() As Integer 'sig
        Dim nNumLongs As Integer 'numlong
        Dim nNumShorts As Integer 'numshort
        Dim fAPR As Single 'sharpe
        Dim fRating As Single 'advrating
        Dim bCalcStats As Boolean
    End Structure

    Private Sub AnalyzePC(ByVal oSignals As CVotingSignalsBase, ByVal oPeriod As CPeriod, ByVal oDP As CNSDPBase, ByVal oSymbol As INSSymbol, ByVal oResult As CVotingResultBase, ByVal bOptimize As Boolean, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef tSettings As EldeLin.TypeAnalyzeSettings)

        Dim i As Integer
        Dim nNumSig As Integer
        Dim atData() As TypeCalcData
        Dim nNumData As Integer
        Dim anSig() As Integer
        Dim anScoreLong() As Short
        Dim anScoreShort() As Short
        Dim abTracksLong() As EldeLin.TypePatternSystemInfo
        Dim nScore As Short
        Dim nSigSign As OSUtility.modSignals.enuSigSign
        Dim bDirty As Boolean
        Dim tStats As EldeLin.TSTATS
        Dim bForceOptimize As Boolean
        Dim bCalcStats As Boolean
        Dim nStartRecOpt As Integer
        Dim nNumRecOpt As Integer

        '3/28/2014 - need a way to track how far the exception gets to, so we know where is throwing
        Dim nLastLineHit As Integer = 0

        On Error GoTo LocalError
        '3/28/2014 - redone to track it better, so that we know where the exception is most likely happening
        nLastLineHit = 1
        ' Reads the full series, from record 0 to NumRec, of this block's voted signals, tracks
        ' and long and short scores. Filtering then changes only the nStartRec to
        ' nStartRec+nNumRec-1 part, and only that range is written back.
        nNumSig = oSignals.VotedSignalsRange(oPeriod.Periodicity, oPeriod.Compression, 0, oDP.NumRec, anSig, abTracksLong, anScoreLong, anScoreShort)
        ' With no voted signals nothing is filtered, and the voted statistics keep their previous
        ' cutoff.
        If nNumSig = 0 Then GoTo LocalExit
        nLastLineHit = 2

        ' Starts with 33 slots; AddSignalsToCalc grows the array and nNumData counts the slots in
        ' use.
        ReDim atData(32)
        'First, gather all signals which need filtering into the array...
        If oSignals.NumChildSignals = 0 Then
            AddSignalsToCalc(oSignals, oPeriod, tSettings.dBTEndDate, nStartRec, nNumRec, atData, nNumData, bCalcStats)
            nLastLineHit = 3

        Else 'NumChildSignals > 0 Then
            For i = 0 To oSignals.NumChildSignals - 1
                AddSignalsToCalc(oSignals.ChildSignals(i), oPeriod, tSettings.dBTEndDate, nStartRec, nNumRec, atData, nNumData, bCalcStats)
                nLastLineHit = 4
            Next i
        End If

        ' With no qualifying advisor there is nothing to combine, so the signals stay as they are.
        If nNumData = 0 Then GoTo LocalExit

        'Calculate the ratings and signal cutoff stats, if needed.
        'We could either calculate the ratings or simply use the score. 
        'In the latter case, we may wish to calculate the stats since those are needed for the optimization.
        If mnVoteMethod <> CBlockVoting.enuVoteMethod.enuBestScore Then
            If bCalcStats Then
                ' The data provider must be a COTDPBase here, otherwise the cast raises and the
                ' error handler ends the sub.
                Dim oDP_OT As EldeLin.COTDPBase = CType(oDP, EldeLin.COTDPBase)
                Dim afClose() As Single
                Dim alTBO() As Integer
                Dim nBarsPerYear As Integer
                Dim nDummy1 As Integer
                Dim nDummy2 As Integer
                nLastLineHit = 5

                'For the statistics, initialize some local arrays for more efficient optimization.
                afClose = oDP_OT.ArrClose()
                alTBO = oDP_OT.ArrTBO
                nBarsPerYear = oDP_OT.TradePeriodPC.NumBarsPerYear

                ' Computing the optimization interval here also leaves nNumRecOpt set for the
                ' cutoff optimization further down, which then skips recomputing it. The last two
                ' outputs are ignored.
                CStrategyBlockUtils.GetOptimizationIntervals(oDP, tSettings, nStartRecOpt, nNumRecOpt, nDummy1, nDummy2)

                'MOD 02/20/2007 - fixed to do the statistics only for those cases which we extracted the signals
                'from a raw signal track. Otherwise the advisors will blend another feature in the stats results.
                For i = 0 To nNumData - 1
                    If atData(i).bCalcStats = True Then
                        CalcStatistics(oDP, afClose, alTBO, nBarsPerYear, nStartRecOpt, nNumRecOpt, atData(i))
                        nLastLineHit = 6
                    End If
                Next i
            End If

            'We can use the internal rating method, or if it doesn't exist, it uses the advisor score.
            FindBestRatings(oDP.SymbolType, atData, nNumData)
            nLastLineHit = 7
        End If

        ' Indexes 0 to 100 mark which scores occur in the range; Optimizator only filters at a
        ' candidate cutoff that matches an occurring score.
        Dim bAdvRating(100) As Boolean
        ' Scores are stored by record index, and records without a signal keep 0.
        Dim anScore(nNumSig - 1) As Short

        'Next, we calculate the signal score and filter the signals if score < nMinAdvisor
        nLastLineHit = 8
        For i = nStartRec + nNumRec - 1 To nStartRec Step -1

            nSigSign = SigSign(CInt(anSig.GetValue(i)))
            nLastLineHit = 9
            If nSigSign Then ' Filtering only needed for advisors. Filters can still shut off advisors.
                nLastLineHit = 10
                If mnVoteMethod <> CBlockVoting.enuVoteMethod.enuBestScore Then

                    nLastLineHit = 11
                    If mnCutoffType <> enuCutoffType.enuAIScore Then
                        nScore = CalcAdvisorRating(nSigSign, i, atData, nNumData, mnTolerance)
                        'Bugfix 2657 wich only saved nscore with update of different value in atData score but were not saved when score found in atData score
                        If nScore <> CShort(IIf(nSigSign = OSUtility.modSignals.enuSigSign.enuLong, anScoreLong.GetValue(i), anScoreShort.GetValue(i))) Then
                            nLastLineHit = 12
                            If nSigSign = OSUtility.modSignals.enuSigSign.enuLong Then
                                anScoreLong.SetValue(nScore, i)
                            Else
                                anScoreShort.SetValue(nScore, i)
                            End If
                            bDirty = True
                        End If
                    End If
                Else
                    nLastLineHit = 13
                    nScore = IIf(nSigSign = OSUtility.modSignals.enuSigSign.enuLong, anScoreLong.GetValue(i), anScoreShort.GetValue(i))
                End If

                'Since the standard cutoff is a fixed score, filter the signal if its below the fixed cutoff
                If mnCutoffType = enuCutoffType.enuFixed And nScore < mnMinAdvisor Then
                    nLastLineHit = 14
                    anSig.SetValue(CShort(0), i)
                    bDirty = True
                End If

                ' These two tables feed OptimizeAdvisor; they are filled for every cutoff type
                ' even though only the optimized one reads them.
                bAdvRating(nScore) = True
                anScore(i) = nScore
                nLastLineHit = 15
            End If

        Next i

        'Determine if we need to run the optimizations
        bForceOptimize = CStrategyBlockUtils.NeedToOptimize(tSettings, mdSettingsDate, tSettings.bForceFullOptimization)

        'If performing optimized filtering, determine the cutoff value
        If mnCutoffType = enuCutoffType.enuOptimized Then

            nLastLineHit = 16
            ' The cached cutoff is keyed by periodicity, compression, backtest end date and, when
            ' nonzero, the dynamic confirm id. It is recomputed when optimization is requested,
            ' forced by NeedToOptimize, or not yet cached; otherwise LoadFloat fills
            ' mfMinOptAdvisor.
            If bOptimize Or bForceOptimize Or Not oResult.LoadFloat(oDP.Periodicity, oDP.Compression, tSettings.dBTEndDate, "OptAdvisor" & TIIf(tSettings.nDynamicConfirmId <> 0, tSettings.nDynamicConfirmId.ToString(), ""), mfMinOptAdvisor) Then

                ' The statistics step runs only for some inputs, so the interval may still be
                ' unset here.
                If nNumRecOpt = 0 Then
                    CStrategyBlockUtils.GetOptimizationIntervals(oDP, tSettings, nStartRecOpt, nNumRecOpt, 0, 0)
                End If
                If nNumRecOpt > 0 Then
                    OptimizeAdvisor(oDP, oSymbol, anSig, anScore, bAdvRating, nStartRecOpt, nNumRecOpt, mfMinOptAdvisor)
                    oResult.SaveFloat(oDP.Periodicity, oDP.Compression, tSettings.dBTEndDate, "OptAdvisor" & TIIf(tSettings.nDynamicConfirmId <> 0, tSettings.nDynamicConfirmId.ToString(), ""), mfMinOptAdvisor)
                Else
                    ' Not saved, so a later run with a usable interval will optimize again rather
                    ' than reuse 100.
                    mfMinOptAdvisor = 100
                End If
            End If

            nLastLineHit = 17
            oSignals.VotedStatistics(oPeriod.Periodicity, oPeriod.Compression, tStats)
            ' CShort rounds the Single cutoff, so 61.5 becomes 62 by banker's rounding. This
            ' rounded value is the one the loop below compares against.
            tStats.nAdvCutoff = CShort(mfMinOptAdvisor)
            oSignals.SetVotedStatistics(oPeriod.Periodicity, oPeriod.Compression, tStats)

            'Filter the signals based on the optimized advisor cutoff
            For i = nStartRec To nStartRec + nNumRec - 1

                ' Second pass over the same range, using the scores updated in the first pass. For
                ' example, with cutoff 62 a long signal scoring 58 is zeroed.
                nSigSign = SigSign(CInt(anSig.GetValue(i)))
                If nSigSign Then
                    If CShort(IIf(nSigSign = OSUtility.modSignals.enuSigSign.enuLong, anScoreLong.GetValue(i), anScoreShort.GetValue(i))) < tStats.nAdvCutoff Then
                        nLastLineHit = 18
                        anSig.SetValue(CShort(0), i)
                        bDirty = True
                    End If
                End If
            Next i
        Else
            'If the advisor filtering cutoff is not optimized, then just read it from the parameter
            oSignals.VotedStatistics(oPeriod.Periodicity, oPeriod.Compression, tStats)
            ' Fixed and AI score modes both record the plain parameter as the cutoff.
            tStats.nAdvCutoff = mnMinAdvisor
            oSignals.SetVotedStatistics(oPeriod.Periodicity, oPeriod.Compression, tStats)
        End If

        nLastLineHit = 19
        If bDirty Then
            ' Writes only the analysis range back, and only if a score or a signal changed.
            oSignals.SetVoteLineRange(oPeriod.Periodicity, oPeriod.Compression, nStartRec, nNumRec, anSig, abTracksLong, anScoreLong, anScoreShort)
        End If

        ' Tells the caller a forced reoptimization happened, without clearing a True set earlier
        ' by other blocks.
        tSettings.bOptimized = tSettings.bOptimized Or bForceOptimize

        nLastLineHit = 20

LocalExit:
        Exit Sub

' Logs the step reached and the key inputs, then leaves normally, so the caller never sees the
' error. If the write-back was not reached, the stored signals are unchanged.
LocalError:

        '3/28/2014 - update error handler to record a bunch of parameters, in-case we have two many of the same exception in a row, for further investigation
        modOTError.Log("CBlockAdvisorFiltering nLabel " & CStr(nLastLineHit))
        modOTError.Log("CBlockAdvisorFiltering nStartRec" & CStr(nStartRec))
        modOTError.Log("CBlockAdvisorFiltering nNumRec" & CStr(nNumRec))
        modOTError.Log("CBlockAdvisorFiltering oDP Symbol" & oDP.Symbol)
        modOTError.Log("CBlockAdvisorFiltering oDP Periodicity" & CStr(oDP.Periodicity))
        modOTError.Log("CBlockAdvisorFiltering oDP Compression" & CStr(oDP.Compression))
        modOTError.Log("CBlockAdvisorFiltering nNumSig" & CStr(nNumSig))
        modOTError.Log("CBlockAdvisorFiltering nSigSign " & CStr(nSigSign))
        modOTError.Log("CBlockAdvisorFiltering mnVoteMethod" & CStr(mnVoteMethod))
        modOTError.Log("CBlockAdvisorFiltering nScore" & CStr(nScore))
        ' bAdvRating is still Nothing when the error happened before its Dim ran, and nScore may
        ' lie outside it, so the log avoids indexing it in those cases.
        If bAdvRating Is Nothing OrElse nScore >= bAdvRating.Length Then
            modOTError.Log("CBlockAdvisorFiltering abAdvRatings(nScore): Error!")
        Else
            modOTError.Log("CBlockAdvisorFiltering abAdvRatings(nScore)" & CStr(bAdvRating(nScore)))
        End If
        modOTError.Log("CBlockAdvisorFiltering bForceOptimize" & CStr(bForceOptimize))
        modOTError.Log("CBlockAdvisorFiltering tStats.nAdvCutoff" & CStr(tStats.nAdvCutoff))
        modOTError.Log("CBlockAdvisorFiltering bDirty" & CStr(bDirty))
        modOTError.Log("CBlockAdvisorFiltering tSettings" & CStr(tSettings.bOptimized))
        modOTError.Log("CBlockAdvisorFiltering atData" & CStr(atData.Length))
        GoTo LocalExit

    End Sub

    'Gathers all the signals to filter, including the child signals.
    'Adds the relevant info tothe atData array.
    Private Sub AddSignalsToCalc(ByVal oSignals As CVotingSignalsBase, ByVal oPeriod As CPeriod, ByVal dBTEndDate As Date, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef atData() As TypeCalcData, ByRef nNumData As Integer, ByRef bCalcStats As Boolean)

        ' A block that votes contributes one entry from its voted line, provided it passed and has
        ' signals in the range. Otherwise each of its tracks on the same periodicity and
        ' compression that passed with signals contributes one entry.
        Dim nNumSig As Integer
        Dim bPassed As Boolean
        Dim ePeriodicity As EldeLin.enuPeriodicity
        Dim nCompression As Short
        Dim anSig() As Integer
        Dim tStats As EldeLin.TypeSysStats
        Dim tVoteStats As EldeLin.TSTATS
        Dim i As Integer

        If oSignals.HasVote = True Then
            If oSignals.VotedPassed = True Then
                nNumSig = oSignals.VotedSignalsRange(oPeriod.Periodicity, oPeriod.Compression, nStartRec, nNumRec, anSig, Nothing, Nothing, Nothing)
                If nNumSig > 0 Then
                    ' When full, the array grows to nNumData+16 as its upper bound; with 33 slots
                    ' all used, it becomes 50.
                    If nNumData > atData.Length - 1 Then
                        ReDim Preserve atData(nNumData + 16)
                    End If
                    oSignals.VotedStatistics(oPeriod.Periodicity, oPeriod.Compression, tVoteStats)
                    atData(nNumData).nNumLongs = tVoteStats.btnl
                    atData(nNumData).nNumShorts = tVoteStats.btns
                    atData(nNumData).fAPR = tVoteStats.btapr
                    atData(nNumData).anSig = anSig
                    ' Statistics are recomputed only when the vote statistics report no trades at
                    ' all; otherwise their APR and counts are trusted.
                    atData(nNumData).bCalcStats = tVoteStats.btnl + tVoteStats.btns = 0
                    bCalcStats = bCalcStats Or atData(nNumData).bCalcStats 'MOD 03/14/2007  does a decode before encode with no signal between blocks. tVoteStats are those of the core block and could be nonzero.
                    nNumData += 1
                End If
            End If
        Else
            ' Tracks at other timeframes are read but skipped by the check below.
            For i = 0 To oSignals.NumTracks(oPeriod.Periodicity, oPeriod.Compression) - 1

                nNumSig = oSignals.TrackSignalsRange(oPeriod.Periodicity, oPeriod.Compression, i, nStartRec, nNumRec, Nothing, bPassed, Nothing, ePeriodicity, nCompression, anSig, Nothing)
                If ePeriodicity = oPeriod.Periodicity And nCompression = oPeriod.Compression Then
                    If bPassed And nNumSig > 0 Then
                        If nNumData > atData.Length - 1 Then
                            ReDim Preserve atData(nNumData + 16)
                        End If
                        ' Track statistics are taken as of the backtest end date.
                        oSignals.TrackStatistics(oPeriod.Periodicity, oPeriod.Compression, i, dBTEndDate, tStats)
                        atData(nNumData).nNumLongs = tStats.nl
                        atData(nNumData).nNumShorts = tStats.ns
                        atData(nNumData).fAPR = tStats.fAPR
                        atData(nNumData).anSig = anSig
                        ' Track entries never set bCalcStats, so a block built only from tracks
                        ' leaves the caller's flag as it was.
                        atData(nNumData).bCalcStats = False 'A track should not need its stats to be calculated
                        nNumData += 1
                    End If
                End If
            Next i
        End If

    End Sub

    'Calculate the advisor stats relevant to the filtering
    Private Sub CalcStatistics(ByVal oDP As CNSDPBase, ByVal afClose() As Single, ByVal alTBO() As Integer, ByVal nNumBarsPerYear As Integer, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef tData As TypeCalcData)

        Dim anSigTamp() As Integer
        Dim tStats As OSUtility.modProfit.TypeProfitStats

        ' Works on a copy, so the stops do not alter the advisor's own signal array, which
        ' CalcAdvisorRating reads later.
        ReDim anSigTamp(tData.anSig.Length - 1)
        tData.anSig.CopyTo(anSigTamp, 0)

        'Applies stops and reversing signals, if required 
        'MOD 04/30/2012 - added this support
        If moStops.ApplyStops(oDP, anSigTamp, Nothing, Nothing, anSigTamp.Length, nStartRec, anSigTamp.Length - 1, False, False) Then
            ' Profit statistics are computed over the optimization interval only, with bars per
            ' year scaling the APR.
            tStats.Calculate(anSigTamp, afClose, alTBO, nNumBarsPerYear, oDP.ProfitData, nStartRec, nNumRec)
            tData.fAPR = tStats.fAPR
            tData.nNumLongs = tStats.nNumLongs
            tData.nNumShorts = tStats.nNumShorts
        End If

    End Sub

    'Determines the optimum cutoff for the specified period.
    Private Function OptimizeAdvisor(ByVal oDP As CNSDPBase, ByVal oSymbol As INSSymbol, ByVal anSig() As Integer, ByVal anScore() As Short, ByVal abAdvRatings() As Boolean, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef fOptAdvisor As Single) As Boolean

        Dim oDPOOS As EldeLin.COTDPBase
        Dim nEndStop As Integer
        Dim nNumGeneratedSignals As Integer
        Dim colArgs As System.Collections.SortedList
        Dim bDirty As Boolean

        colArgs = New SortedList

        ' Default cutoff if no optimization result is produced; 100 filters every score
        ' CalcAdvisorRating can give.
        fOptAdvisor = 100
        Try

            'Gather as many unique signals as possible before the first frame to make the filtering more consistent from one frame to the next.
            nEndStop = nStartRec + nNumRec
            nNumGeneratedSignals = oDP.NumRec
            ' The data provider must be a CDP; the copy is made with the end of the optimization
            ' interval and cast back to COTDPBase for the optimizer.
            oDPOOS = CType(CType(oDP, CDP).Copy(nEndStop), EldeLin.COTDPBase)

            ' The rating and score tables reach Optimizator only through this list, under the keys
            ' it reads back.
            colArgs.Add("AdvRatings", abAdvRatings)
            colArgs.Add("AdvValues", anScore)
            ' The constants 0, 100 and 1 correspond to the 0 to 100 index range of the rating
            ' table that Optimizator looks up. Each candidate is scored by mnOptimizeBy, and the
            ' chosen value is returned in fOptAdvisor.
            bDirty = COptimizator.OptimizeRangeParam(moStops, oDPOOS, oSymbol, anSig, anScore, anScore, nEndStop, True, nStartRec, nNumRec, mnOptimizeBy, 0, 100, 1, 0, fOptAdvisor, New COptimizator.OptimizeDelegateParamSingle(AddressOf Optimizator), colArgs)

        Catch ex As Exception
            ' Logs the context, then rethrows, so AnalyzePC's error handler ends the analysis.
            modOTError.Log(String.Format("{0};{1} {2}/{3}: OptimizeAdvisor failed. DPNumRec={4}, StartRec={5}, NumRec={6}, NumSig={7}, anSig.Length={8}", oDP.Exchange, oDP.Symbol, oDP.Periodicity, oDP.Compression, nNumGeneratedSignals, nStartRec, nNumRec, nEndStop, anSig.Length))
            Throw ex
        End Try

        Return bDirty

    End Function

    ''' <summary>
    ''' Called by the optimizer for each candidate cutoff. It zeroes the signals scoring below the
    ''' candidate and reports whether any were removed.
    ''' </summary>
    Private Function Optimizator(ByRef anSig() As Integer, ByRef nNumSig As Integer, ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal oListArgs As SortedList, ByVal nParamIndex As Integer, ByVal fParamValue As Single) As Boolean

        Dim i As Integer
        Dim abAdvRatings() As Boolean
        Dim anScore() As Short
        Dim nParamValue As Short
        Dim bDirty As Boolean

        'This sub is only or "named" values
        'NOTE: Optimization is over the discrete sets of advisor ratings
        abAdvRatings = CType(oListArgs("AdvRatings"), Boolean())
        anScore = CType(oListArgs("AdvValues"), Short())
        nParamValue = CShort(fParamValue)

        ' For example, with scores 45 and 70 present, candidate 50 changes nothing and returns
        ' False, while candidate 70 zeroes every signal scoring below 70.
        If abAdvRatings(nParamValue) Then
            ' Signals and scores share the same index, so anScore must be at least nNumSig long.
            For i = 0 To nNumSig - 1
                If anScore(i) < nParamValue Then
                    bDirty = True
                    anSig(i) = 0
                End If
            Next i
        End If
        Optimizator = bDirty
    End Function

    'Uses the advisor ratings to map to the rating probabilties
    Private Sub FindBestRatings(ByVal nSymbolType As EldeLin.enuSymbolType, ByVal atData() As TypeCalcData, ByVal nNumData As Integer)

        ' atData is an array, so the ratings written into its elements reach AnalyzePC even though
        ' it is passed ByVal.
        Dim i As Integer
        Dim fSharpeEst As Single
        Dim dMin As Double
        Dim dSharpe As Double
        Dim dRating As Double
        Dim dNumSignal As Double

        For i = 0 To nNumData - 1

            ' The trade count scales the APR down when there are few trades, to show how much
            ' evidence stands behind it.
            dNumSignal = atData(i).nNumLongs + atData(i).nNumShorts
            ' dRating rises from about -0.02 at 0 trades to about 0.625 at 6 trades and approaches
            ' 1 as trades increase.
            dRating = 1 - Exp(0.02 - dNumSignal / 6)
            ' dMin goes from about 0.49 at 0 trades to about 0.81 at 6 and approaches 1, so an APR
            ' of 20 on 6 trades counts as about 16.2.
            dMin = 0.5 + 0.5 * dRating
            fSharpeEst = CSng(atData(i).fAPR * dMin)

            'Map the sharpe estimate to a probability in the range given. The better the advisor stats, 
            'the closer to 1 the probability.
            Select Case nSymbolType
                Case EldeLin.enuSymbolType.enuSymbolTypeStock, EldeLin.enuSymbolType.enuSymbolTypeFuture, EldeLin.enuSymbolType.enuSymbolTypeIndex, _
                     EldeLin.enuSymbolType.enuSymbolTypeForex, EldeLin.enuSymbolType.enuSymbolTypeFund, EldeLin.enuSymbolType.enuSymbolTypeCommodity, EldeLin.enuSymbolType.enuSymbolTypeCommodity

                    ' Zero or negative estimates give 0.4. The square root curve meets 0.4 at 0
                    ' and exactly 1 at 105, since sqrt(8*105/5+1) is 13, so the mapping has no
                    ' jumps.
                    If fSharpeEst <= 0 Then
                        dSharpe = 0.4
                    ElseIf fSharpeEst >= 105 Then
                        dSharpe = 1
                    Else
                        ' For example, an estimate of 15 gives sqrt(25) = 5, so 5*(7+5)/100 = 0.6.
                        dSharpe = 5 * (7 + Sqrt(8 * fSharpeEst / 5 + 1))
                        dSharpe = dSharpe / 100
                    End If

                ' Group and composite symbols use a flatter curve that reaches 1 only at 210; an
                ' estimate of 30 gives sqrt(25) = 5 and so 0.6.
                Case EldeLin.enuSymbolType.enuSymbolTypeNotSet, EldeLin.enuSymbolType.enuSymbolTypeGroup, EldeLin.enuSymbolType.enuSymbolTypeComposite, EldeLin.enuSymbolType.enuSymbolTypeComposite

                    If fSharpeEst <= 0 Then
                        dSharpe = 0.4
                    ElseIf fSharpeEst >= 210 Then
                        dSharpe = 1
                    Else
                        dSharpe = 5 * (7 + Sqrt(4 * fSharpeEst / 5 + 1))
                        dSharpe = dSharpe / 100
                    End If

            End Select

            ' The trade count penalty is applied a second time here. For example, many trades with
            ' an APR of 15 give about 0.6, while 6 trades give about 0.81*0.55 = 0.45.
            atData(i).fRating = CSng(dMin * dSharpe)

            ' Keeps the rating positive for the products taken in CalcAdvisorRating.
            If atData(i).fRating < 0 Then
                atData(i).fRating = 0.001
            End If

        Next i

    End Sub

    'Maps the rating probabilities to a score
    Private Function CalcAdvisorRating(ByVal nSigSign As OSUtility.modSignals.enuSigSign, ByVal nRec As Integer, ByVal atData() As TypeCalcData, ByVal nNumData As Integer, ByVal nTolerance As Integer) As Short

        ' Combines the ratings of every advisor active at nRec into one score between 1 and 99 for
        ' a signal in direction nSigSign.
        Dim i As Integer
        Dim dp As Double
        Dim nNumAdvisor As Integer
        Dim dUp As Double
        Dim dDn As Double
        Dim dLu As Double
        Dim dLi As Double
        Dim dAlpha As Double
        Dim nSigSignAdvisor As OSUtility.modSignals.enuSigSign

        ' Starting both at 1 means that with no advisor active, dp comes out as 0.5, which becomes
        ' 45 with tolerance 0.
        dUp = 1
        dDn = 1

        For i = 0 To nNumData - 1
            ' An advisor counts as active at nRec according to GetSignal with the tolerance, not
            ' only by its exact value at that bar.
            nSigSignAdvisor = SigSign(GetSignal(nRec, atData(i).anSig, nTolerance, False))
            ' Should enuNone be considered anything other than dn -- for PredictorFilterings? 
            ' Answer: Not for advisors.
            If nSigSignAdvisor = OSUtility.modSignals.enuSigSign.enuNone Then Continue For

            'Update the up and down probabilities based on the advisor rating
            If nSigSignAdvisor = nSigSign Then
                ' An agreeing advisor with rating r multiplies the odds for the signal by r/(1-r).
                ' For example, ratings 0.6 and 0.7 that both agree give dUp 0.42 and dDn 0.12, so
                ' dp is about 0.778.
                dUp = dUp * atData(i).fRating
                dDn = dDn * (1 - atData(i).fRating)
                nNumAdvisor = nNumAdvisor + 1
            Else
                ' A disagreeing advisor moves the odds the other way by the same amount.
                dDn = dDn * atData(i).fRating
                dUp = dUp * (1 - atData(i).fRating)
            End If
        Next i

        'Normalize the up probability, taking care not to divide by zero.
        If (dUp + dDn) > 0 Then
            ' The sum can be 0, for instance when one advisor rated 1 agrees and another rated 1
            ' disagrees; dp is then 0 and the score ends up clamped to 1.
            dp = dUp / (dUp + dDn)
        Else
            dp = 0
        End If

        'Transform the probability to a score
        If dp >= 0.99 Then
            ' At 0.99999 and above the score is 99. Between 0.99 and that, the lower of
            ' 90-ln(1-dp)*alpha and dp*100 is used: dp 0.995 with tolerance 0 gives 90+5.30*0.972,
            ' about 95.15, against 99.5, so the score is 95.
            If dp >= 0.99999 Then ' really significant
                dp = 99
            Else
                dLu = Math.Log(1 - dp)
                ' A larger tolerance shrinks alpha, so the log term adds less to 90 and the score
                ' is lower.
                dAlpha = Exp((nTolerance + 1) / -35)
                dLi = 90 - dLu * dAlpha
                dp = dp * 100
                dp = Min(dLi, dp)
            End If
        Else
            ' Below 0.3 the score is just the percentage, so 0.2 gives 20.
            If dp < 0.3 Then
                dp = dp * 100
            Else
                ' From 0.3 up, 4.5 points are removed, plus ln(tolerance+1)/1.1: dp 0.778 with
                ' tolerance 0 gives 73.3, and with tolerance 2 gives about 72.3.
                dp = (dp - 0.045) * 100 - Math.Log(nTolerance + 1) / 1.1
            End If
        End If

        'Round dp to the nearest whole number
        dLu = Math.Floor(dp)
        dLi = dp - dLu
        ' A fraction of exactly 0.5 rounds down, so 45.5 becomes 45 while 45.6 becomes 46.
        dp = dLu + CDbl(IIf(dLi > 0.5, 1, 0))

        ' Keeps every computed score within 1 to 99, which also keeps it inside the 0 to 100
        ' rating table used by AnalyzePC.
        If dp < 1 Then
            dp = 1
        ElseIf dp > 99 Then
            dp = 99
        End If

        Return CShort(dp)

    End Function

    'MOD 3/13/2013 - Adding filter probe
    Friend Sub SetupVoteProbe(ByRef oFilteringProbe As ctlBlockAdvisorFilteringProbe, ByVal oSignals As EldeLin.CVotingSignalsBase, ByVal oResult As EldeLin.CVotingResultBase, ByVal oDP As EldeLin.CNSDPBase, ByVal nRec As Integer, ByVal tSettings As EldeLin.TypeAnalyzeSettings)

        ' Stays 0 unless the cutoff is optimized, so the probe gets 0 as the optimized cutoff in
        ' the fixed and AI score modes.
        Dim fOptAdvCutoff As Single

        fOptAdvCutoff = 0

        ' Reads the cached value with the same key AnalyzePC uses, rather than mfMinOptAdvisor, so
        ' the probe shows the cutoff stored for this end date and confirm id.
        If mnCutoffType = enuCutoffType.enuOptimized Then
            oResult.LoadFloat(oDP.Periodicity, oDP.Compression, tSettings.dBTEndDate, "OptAdvisor" & TIIf(tSettings.nDynamicConfirmId <> 0, tSettings.nDynamicConfirmId.ToString(), ""), fOptAdvCutoff)
        End If

        ' The probe receives both cutoffs and the cutoff type, so it can show whichever one
        ' applies.
        oFilteringProbe.SetupVoteProbe(oDP, oSignals, nRec, mnOptimizeBy, mnMinAdvisor, fOptAdvCutoff, mnCutoffType)
    End Sub

    'MOD 3/14/2013 - Add advisor cutoff as overall vote stat
    Friend Function AdvisorCutOff() As Single
        ' In optimized mode this is the value from the most recent analysis or cache load; in both
        ' other modes it is the fixed parameter.
        If mnCutoffType = enuCutoffType.enuOptimized Then
            AdvisorCutOff = mfMinOptAdvisor
        Else
            AdvisorCutOff = mnMinAdvisor
        End If
    End Function

End Class
