' Filters voted signals through an ARM2 knowledge base and keeps those whose historical confidence
' is high enough. The canned accuracy levels and knowledge bases for stocks, funds and each
' futures commodity are read once into shared fields by the first constructor call. Each block
' then keeps its own copy, which the user tunes. ApplySettings and SaveINISettings move that copy
' to and from a CIni; load, save, serialization and the edit dialog all go through them. At run
' time, Analyze calls DoAnalyze, which gathers every voting system's signals and statistics and
' then calls AnalyzeDay once for each voted signal in range. AnalyzeDay records the kept signals
' and their scores for the vote line.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Runtime.Serialization
Imports System.Security.Permissions
Imports EldeLin
Imports WelmeLor
Imports OSUtility
Imports OSUtility.CIni
Imports OSUtility.CADOConnection
Imports OSUtility.modSignals
Imports OSVotingEngine.CVotingSignals

#If (OSVotingEngineExclude = False) Then
<Serializable()> Partial Public Class CBlockARM2R2
	Inherits CStrategyBlockBase
	Implements ISerializable
  ''' <summary>
  ''' Base names of the knowledge base files, appended to UserAppPath. A knowledge base is loaded
  ''' only when both its ".ini" and ".kb" files exist.
  ''' </summary>
  Friend Const STOCKSKBFILE = "\Stocks1"
  Friend Const FUNDSKBFILE = "\Funds1"
  Friend Const FUTURESKBFILE = "\Futures2"
  ''' <summary>
  ''' Minimum confidence, in percent of good hits, that a signal needs to be kept outside
  ''' optimization. For example, a signal scoring 55 is dropped unless bOptimize is set.
  ''' </summary>
  Private Const ADVISORCUTOFF As Short = 60

  Partial Public Structure TypeCannedSettings
    ''' <summary>
    ''' The INI section the levels were read from, for example "General" for stocks and funds, or a
    ''' commodity's section for futures.
    ''' </summary>
    Public sName As String
    ''' <summary>
    ''' Selects the slot of atKBLookup passed to FetchRecord: 0 is the custom level, and 1 to the
    ''' level count are the canned levels.
    ''' </summary>
    Public nIndex As Integer
    ''' <summary>
    ''' Slot 0 holds the custom thresholds; slots 1 to N hold the canned levels in the order of
    ''' their INI keys.
    ''' </summary>
    Friend atKBLookup() As CARM2KB.TypeKBLookup
    ''' <summary>
    ''' Set only by the loading constructor. A structure reset with Nothing has this False, so
    ''' saving and applying skip it.
    ''' </summary>
    Public bAvailable As Boolean

    ''' <summary>
    ''' The canned accuracy levels of one knowledge base: level n (1 to nNumLevels) is the key
    ''' sKeyPrefix &amp; n of section sSection in the knowledge base's INI file, holding
    ''' "MinAdvisor,MinHits,MinDeviation,MinRewardRisk". Slot 0 is the user's custom level; it
    ''' starts as the most accurate canned level, which is also the one selected.
    ''' </summary>
    Friend Sub New(ByVal sIniPath As String, ByVal sSection As String, ByVal nNumLevels As Integer, ByVal sKeyPrefix As String)
      Dim asValues() As String
      Dim nLevel As Integer

      sName = sSection
      ' ReDim with the level count gives that count plus one slots, so index 0 is free for the
      ' custom level.
      ReDim atKBLookup(nNumLevels)
      For nLevel = 1 To nNumLevels
        ' A missing key yields "0,0,0,0". Val reads the leading number of each field and gives 0
        ' for text, so a bad field becomes a zero threshold rather than an error.
        asValues = CIni.LoadStringFromIni(sIniPath, sSection, sKeyPrefix & nLevel.ToString, "0,0,0,0").Split(","c)
        ' A line with fewer than four fields leaves that level at the structure default.
        If asValues.Length >= 4 Then
          atKBLookup(nLevel) = New CARM2KB.TypeKBLookup(CInt(Val(asValues(0))), CInt(Val(asValues(1))), CSng(Val(asValues(2))), CSng(Val(asValues(3))))
        End If
      Next nLevel
      ' Seeds the custom slot with the last level read, so custom editing starts from that level's
      ' thresholds.
      atKBLookup(0) = atKBLookup(nNumLevels)
      nIndex = nNumLevels
      bAvailable = True
    End Sub

    ''' <summary>
    ''' Gives the target a new array of the same length, so replacing an entry in the copy, as
    ''' ApplySettings does with slot 0, leaves the source array's entry unchanged.
    ''' </summary>
    Friend Sub CopyTo(ByRef tData As TypeCannedSettings)
      tData.sName = sName
      tData.nIndex = nIndex
      tData.bAvailable = bAvailable
      ' A structure reset with Nothing has no array; the copy gets an empty array so that Length
      ' is 0.
      If atKBLookup Is Nothing Then
        ReDim tData.atKBLookup(-1)
      Else
        ReDim tData.atKBLookup(atKBLookup.Length - 1)
        Dim nIndex As Integer
        For nIndex = 0 To atKBLookup.Length - 1
          tData.atKBLookup(nIndex) = atKBLookup(nIndex)
        Next
      End If
    End Sub
  End Structure

  ''' <summary>
  ''' Set at the end of LoadCannedSettings; the first constructor call loads the shared data and
  ''' later calls reuse it.
  ''' </summary>
  Private Shared mbInitialized As Boolean
  Private Shared mtCannedStocks As TypeCannedSettings
  Private Shared mtCannedFunds As TypeCannedSettings
  ''' <summary>
  ''' One entry per futures commodity, in the order of the COMMODITY_n keys; the futures INI
  ''' sections are numbered by this position.
  ''' </summary>
  Private Shared matCannedFutures() As TypeCannedSettings
  Private Shared moStocksKB As CARM2KB
  Private Shared moFundsKB As CARM2KB
  Private Shared moFuturesKB As CARM2KB

  ''' <summary>
  ''' Fills the shared canned settings and knowledge bases from UserAppPath. Any group whose two
  ''' files are missing is reset, so its bAvailable is False and its knowledge base is Nothing.
  ''' </summary>
  Private Shared Sub LoadCannedSettings()
    ' And evaluates both FileExists calls; the group loads only when both return True.
    If FileExists(UserAppPath & STOCKSKBFILE & ".ini") And FileExists(UserAppPath & STOCKSKBFILE & ".kb") Then
      mtCannedStocks = New TypeCannedSettings(UserAppPath & STOCKSKBFILE & ".ini", "General", 5, "TARGET_")
      moStocksKB = New CARM2KB(UserAppPath & STOCKSKBFILE & ".ini", UserAppPath & STOCKSKBFILE & ".kb")
    Else
      ' Assigning Nothing resets the structure: bAvailable becomes False and atKBLookup becomes
      ' Nothing.
      mtCannedStocks = Nothing
      moStocksKB = Nothing
    End If
    If FileExists(UserAppPath & FUNDSKBFILE & ".ini") And FileExists(UserAppPath & FUNDSKBFILE & ".kb") Then
      mtCannedFunds = New TypeCannedSettings(UserAppPath & FUNDSKBFILE & ".ini", "General", 5, "TARGET_")
      moFundsKB = New CARM2KB(UserAppPath & FUNDSKBFILE & ".ini", UserAppPath & FUNDSKBFILE & ".kb")
    Else
      mtCannedFunds = Nothing
      moFundsKB = Nothing
    End If
    'get futures
    ReDim matCannedFutures(-1)
    Dim sSection As String
    Dim sIniPath As String = UserAppPath & FUTURESKBFILE & ".ini"
    Dim nIndex As Integer
    ' If the futures files are absent, the array stays empty and futures have no knowledge base.
    If FileExists(UserAppPath & FUTURESKBFILE & ".ini") And FileExists(UserAppPath & FUTURESKBFILE & ".kb") Then
      ' Futures sections are listed under keys COMMODITY_0, COMMODITY_1 and so on, read until a
      ' key is missing or empty. For example, if COMMODITY_0 and COMMODITY_1 exist but COMMODITY_2
      ' does not, two entries are built.
      sSection = LoadStringFromIni(sIniPath, "CANNED SETTINGS", "COMMODITY_" & nIndex.ToString, "")
      moFuturesKB = New CARM2KB(UserAppPath & FUTURESKBFILE & ".ini", UserAppPath & FUTURESKBFILE & ".kb")
      Do While Len(sSection) > 0
        ReDim Preserve matCannedFutures(nIndex)
        ' Each commodity has three levels with keys such as "C0 TARGET_1" to "C0 TARGET_3", read
        ' from the section the COMMODITY_n key names.
        matCannedFutures(nIndex) = New TypeCannedSettings(sIniPath, sSection, 3, "C" & nIndex.ToString & " TARGET_")
        nIndex += 1
        sSection = LoadStringFromIni(sIniPath, "CANNED SETTINGS", "COMMODITY_" & nIndex.ToString, "")
      Loop
    Else
      moFuturesKB = Nothing
    End If
    mbInitialized = True
  End Sub

  ''' <summary>
  ''' The canned settings and knowledge bases are read once and shared by every block; each new
  ''' block starts with its own copy of the canned settings.
  ''' </summary>
  Public Sub New()
    Dim nIndex As Integer

    ' The shared data must exist before it is copied below; the flag makes this load happen once
    ' per process.
    If Not mbInitialized Then LoadCannedSettings()

    ' Each block edits its own copies, so one block's custom levels never alter the shared canned
    ' data's arrays.
    mtCannedStocks.CopyTo(mtStocks)
    mtCannedFunds.CopyTo(mtFunds)
    ReDim matFutures(matCannedFutures.Length - 1)
    For nIndex = 0 To matCannedFutures.Length - 1
      matCannedFutures(nIndex).CopyTo(matFutures(nIndex))
    Next
    ' A new block counts as changed, so its first save stamps a settings date.
    mbDirty = True
  End Sub

  ''' <summary>
  ''' Deserialization constructor. Me.New builds the canned copies first, because ApplySettings only
  ''' overlays values on groups that are available. The date is then reset to now rather than kept
  ''' from the stream.
  ''' </summary>
  Protected Sub New(ByVal oData As System.Runtime.Serialization.SerializationInfo, ByVal oContext As System.Runtime.Serialization.StreamingContext)
    Me.New
    Dim oIni As CIni = oData.GetValue("oIni", GetType(CIni))
    ApplySettings(oIni)
    mbDirty = True
    mdSettingsDate = Now
  End Sub

  ''' <summary>
  ''' Stores the settings as a CIni under "oIni", the same form the deserialization constructor
  ''' reads back.
  ''' </summary>
  <SecurityPermission(SecurityAction.Demand, SerializationFormatter:=True)> _
  Protected Sub GetObjectData(ByVal oData As System.Runtime.Serialization.SerializationInfo, ByVal oContext As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
    Dim oIni As CIni = New CIni
    SaveINISettings(oIni)
    oData.AddValue("oIni", oIni, GetType(CIni))
  End Sub

  ''' <summary>
  ''' Passed to GetSignal as its tolerance when AnalyzeDay reads each system's signal on the voted
  ''' record.
  ''' </summary>
  Friend Property Tolerance() As Integer
    Get
      Return mnTolerance
    End Get
    Set(ByVal Value As Integer)
      mnTolerance = Value
    End Set
  End Property

  Private mnTolerance As Integer

  Private mtStocks As TypeCannedSettings
  Private mtFunds As TypeCannedSettings
  Private matFutures() As TypeCannedSettings

  'ABOUT INFORMATION
  Public Overrides Function Name() As String
    ' Every override uses the same guard: the exception filter fills sNativeInfo before the catch
    ' block logs it. A caught exception is not rethrown, so a function then returns its type's
    ' default.
    Dim sNativeInfo As String = String.Empty
    Try
      Return "ARM2R2KB"
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
  End Function

  Public Overrides Function Description() As String
    Dim sNativeInfo As String = String.Empty
    Try
      Return "ARM2 Release 2 knowledge base"
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
  End Function

  Public Overrides Function LongDescription() As String
    Dim sNativeInfo As String = String.Empty
    Try
      Return "Filter signals using the ARM2 Knowledge Base."
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
  End Function

  Public Overrides ReadOnly Property Symbol() As String
    Get
      Dim sNativeInfo As String = String.Empty
      Try
        Return ""
      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
      End Try
    End Get
  End Property

  Public Overrides ReadOnly Property Timeframe() As Integer
    Get
      Dim sNativeInfo As String = String.Empty
      Try
        Return 0
      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
      End Try
    End Get
  End Property

  'OBJECT CONFIGURATION
  Public Overrides ReadOnly Property AcceptsMultipleConnections() As Boolean
    Get
      Dim sNativeInfo As String = String.Empty
      Try
        Return False
      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
      End Try
    End Get
  End Property

  Public Overrides ReadOnly Property HasTracks() As Boolean
    Get
      Dim sNativeInfo As String = String.Empty
      Try
        Return False
      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
      End Try
    End Get
  End Property

  Public Overrides ReadOnly Property HasVote() As Boolean
    Get
      Dim sNativeInfo As String = String.Empty
      Try
        Return False
      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
      End Try
    End Get
  End Property

  ''' <summary>
  ''' This block filters other blocks' signals; it casts no vote of its own and has no tracks.
  ''' </summary>
  Public Overrides ReadOnly Property HasFilters() As Boolean
    Get
      Dim sNativeInfo As String = String.Empty
      Try
        Return True
      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
      End Try
    End Get
  End Property

  'SETTINGS MANAGEMENT
  Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String)
    Dim sNativeInfo As String = String.Empty
    Try
      ' Delegates to the full overload with no database, so the strategy path is used as the
      ' settings store.
      LoadSettings(sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, Nothing, Nothing)
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
  End Sub

  Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String, _
   ByVal oDB As dao.Database, ByVal oADOConn As System.Data.OleDb.OleDbConnection)
    Dim sNativeInfo As String = String.Empty
    Try
      Dim sPath As String
      Dim oIni As CIni

      ' With a database, its Name is both the displayed name and what CIni is opened on; otherwise
      ' the strategy path is.
      If oDB Is Nothing Then
        sPath = sStrategyPath
      Else
        sPath = oDB.Name
      End If
      goProcess.ProcessMajor = TL("Loading: %1: %2", Path.GetFileNameWithoutExtension(sPath), msUniqueID)
      oIni = New CIni(sPath, msUniqueID, sStrategyPassWord, oDB)
      ApplySettings(oIni)
      ' The 1/1/1970 default from ApplySettings marks settings that were never dated. They are
      ' stamped now and written back, so later optimization checks compare against a fixed date.
      If mdSettingsDate = #1/1/1970# Then
        mdSettingsDate = Now
        oIni.SaveData("General", "SettingsDate", mdSettingsDate)
      End If
      ' Settings just loaded match the store, so nothing needs saving.
      mbDirty = False
      oIni.Dispose()
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
  End Sub

  Public Overrides Sub SaveSettings(ByVal sPath As String, ByVal bReSave As Boolean)
    Dim sNativeInfo As String = String.Empty
    Try
      Dim oIni As CIni

      oIni = New CIni(sPath, msUniqueID)
      goProcess.ProcessMajor = TL("Saving: %1: %2", Path.GetFileNameWithoutExtension(sPath), msUniqueID)
      ' The date moves only when something changed, so saving unchanged settings keeps the date
      ' that NeedToOptimize compares against.
      If mbDirty Then
        mdSettingsDate = Now
      End If
      SaveINISettings(oIni)
      mbDirty = False
      oIni.Dispose()
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
  End Sub

  ''' <summary>
  ''' Writes only the selected level index and the custom thresholds from slot 0 of each group; the
  ''' canned levels are always reread from the knowledge base INI files. Sections are "Stocks",
  ''' "Futures: n", "Funds" and "General".
  ''' </summary>
  Friend Sub SaveINISettings(ByVal oIni As CIni)
    Dim sSection As String
    Dim nIndex As Integer

    If mtStocks.bAvailable Then
      oIni.SaveData("Stocks", "Accuracy", mtStocks.nIndex)
      oIni.SaveData("Stocks", "CustomMinAdvisor", mtStocks.atKBLookup(0).nMinAdvisor)
      oIni.SaveData("Stocks", "CustomMinHits", mtStocks.atKBLookup(0).nMinHits)
      oIni.SaveData("Stocks", "CustomMinDeviation", mtStocks.atKBLookup(0).fMinDeviation)
      oIni.SaveData("Stocks", "CustomMinRewardRisk", mtStocks.atKBLookup(0).fMinRewardRisk)
    End If

    ' Futures sections are named by array position. If the commodity order in the knowledge base
    ' INI changes, saved settings attach to different commodities.
    If matFutures.Length > 0 Then
      For nIndex = 0 To matFutures.Length - 1
        sSection = "Futures: " & nIndex
        oIni.SaveData(sSection, "Accuracy", matFutures(nIndex).nIndex)
        oIni.SaveData(sSection, "CustomMinAdvisor", matFutures(nIndex).atKBLookup(0).nMinAdvisor)
        oIni.SaveData(sSection, "CustomMinHits", matFutures(nIndex).atKBLookup(0).nMinHits)
        oIni.SaveData(sSection, "CustomMinDeviation", matFutures(nIndex).atKBLookup(0).fMinDeviation)
        oIni.SaveData(sSection, "CustomMinRewardRisk", matFutures(nIndex).atKBLookup(0).fMinRewardRisk)
      Next
    End If

    If mtFunds.bAvailable Then
      oIni.SaveData("Funds", "Accuracy", mtFunds.nIndex)
      oIni.SaveData("Funds", "CustomMinAdvisor", mtFunds.atKBLookup(0).nMinAdvisor)
      oIni.SaveData("Funds", "CustomMinHits", mtFunds.atKBLookup(0).nMinHits)
      oIni.SaveData("Funds", "CustomMinDeviation", mtFunds.atKBLookup(0).fMinDeviation)
      oIni.SaveData("Funds", "CustomMinRewardRisk", mtFunds.atKBLookup(0).fMinRewardRisk)
    End If

    oIni.SaveData("General", "SettingsDate", mdSettingsDate)
  End Sub

  ''' <summary>
  ''' Mirror of SaveINISettings. Each custom value defaults to the current slot 0 value, so a
  ''' missing key keeps the canned seed. Groups that are not available are skipped, keeping their
  ''' saved values out of the block.
  ''' </summary>
  Private Sub ApplySettings(ByVal oIni As CIni)
    Dim sSection As String
    Dim nIndex As Integer
    Dim nMinAdvisor As Integer
    Dim nMinHits As Integer
    Dim fMinDeviation As Single
    Dim fMinRewardRisk As Single

    If mtStocks.bAvailable Then
      ' The default accuracy of 5 picks the last of the five canned stock levels, matching what
      ' the canned constructor selects.
      mtStocks.nIndex = oIni.LoadData("Stocks", "Accuracy", 5)
      nMinAdvisor = oIni.LoadData("Stocks", "CustomMinAdvisor", mtStocks.atKBLookup(0).nMinAdvisor)
      nMinHits = oIni.LoadData("Stocks", "CustomMinHits", mtStocks.atKBLookup(0).nMinHits)
      fMinDeviation = oIni.LoadData("Stocks", "CustomMinDeviation", mtStocks.atKBLookup(0).fMinDeviation)
      fMinRewardRisk = oIni.LoadData("Stocks", "CustomMinRewardRisk", mtStocks.atKBLookup(0).fMinRewardRisk)
      mtStocks.atKBLookup(0) = New CARM2KB.TypeKBLookup(nMinAdvisor, nMinHits, fMinDeviation, fMinRewardRisk)
    End If

    If matFutures.Length > 0 Then
      For nIndex = 0 To matFutures.Length - 1
        sSection = "Futures: " & nIndex
        ' Futures have three canned levels, so the default index is 3.
        matFutures(nIndex).nIndex = oIni.LoadData(sSection, "Accuracy", 3)
        nMinAdvisor = oIni.LoadData(sSection, "CustomMinAdvisor", matFutures(nIndex).atKBLookup(0).nMinAdvisor)
        nMinHits = oIni.LoadData(sSection, "CustomMinHits", matFutures(nIndex).atKBLookup(0).nMinHits)
        fMinDeviation = oIni.LoadData(sSection, "CustomMinDeviation", matFutures(nIndex).atKBLookup(0).fMinDeviation)
        fMinRewardRisk = oIni.LoadData(sSection, "CustomMinRewardRisk", matFutures(nIndex).atKBLookup(0).fMinRewardRisk)
        matFutures(nIndex).atKBLookup(0) = New CARM2KB.TypeKBLookup(nMinAdvisor, nMinHits, fMinDeviation, fMinRewardRisk)
      Next
    End If

    If mtFunds.bAvailable Then
      mtFunds.nIndex = oIni.LoadData("Funds", "Accuracy", 5)
      nMinAdvisor = oIni.LoadData("Funds", "CustomMinAdvisor", mtFunds.atKBLookup(0).nMinAdvisor)
      nMinHits = oIni.LoadData("Funds", "CustomMinHits", mtFunds.atKBLookup(0).nMinHits)
      fMinDeviation = oIni.LoadData("Funds", "CustomMinDeviation", mtFunds.atKBLookup(0).fMinDeviation)
      fMinRewardRisk = oIni.LoadData("Funds", "CustomMinRewardRisk", mtFunds.atKBLookup(0).fMinRewardRisk)
      mtFunds.atKBLookup(0) = New CARM2KB.TypeKBLookup(nMinAdvisor, nMinHits, fMinDeviation, fMinRewardRisk)
    End If

    ' A missing date falls back to the 1/1/1970 marker, which LoadSettings detects and replaces.
    mdSettingsDate = oIni.LoadData("General", "SettingsDate", #1/1/1970#)
  End Sub

  '  'EDIT OPERATIONS
  Public Overrides Function EditSettings(ByVal sProfileName As String, ByVal sStrategyPath As String, ByVal delAddBlock As DelegateAddStrategyMakerBlock) As Boolean
    Dim sNativeInfo As String = String.Empty
    Try
      ' Forwards to EditSettingsEx with no parameter or block delegates.
      EditSettings = EditSettingsEx(sProfileName, sStrategyPath, Nothing, Nothing)
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
  End Function

  Public Overrides Function EditSettingsEx(ByVal sProfileName As String, ByVal sPath As String, ByVal delAddParam As DelegateAddStrategyFinderParameter, ByVal delAddBlock As DelegateAddStrategyMakerBlock) As Boolean
    Dim sNativeInfo As String = String.Empty
    Try
      Dim bReturnVal As Boolean

      ' Access to any one of the three ARM2 groups is enough to open the dialog; without any, the
      ' call returns False with no change.
      If Not (goSecurity.AuthorizedARM2Stocks Or goSecurity.AuthorizedARM2Futures Or goSecurity.AuthorizedARM2Funds) Then
        MsgBox(TL("You're not authorized to use ARM2."), MsgBoxStyle.Exclamation, "Not Authorized")
        EditSettingsEx = False
        Exit Function
      End If

      Dim oForm As New frmBlockARM2R2
      ' The control receives the current settings. Values are copied back only when the dialog
      ' closes with OK, so Cancel leaves the block untouched.
      InitUI(sPath, oForm.ctlBlockARM2R21)
      bReturnVal = (oForm.ShowDialog = DialogResult.OK)
      If bReturnVal Then
        GetValuesFromUI(oForm.ctlBlockARM2R21)
      End If
      oForm.Dispose()
      EditSettingsEx = bReturnVal
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
  End Function

  ''' <summary>
  ''' Settings live in a database table named after msUniqueID; deleting drops that table if it
  ''' exists.
  ''' </summary>
  Public Overrides Sub DeleteSettings(ByVal sPath As String)
    Dim sNativeInfo As String = String.Empty
    Dim oADOConn As CADOConnection = Nothing
    Try

      oADOConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sPath)
      oADOConn.Open()
      If oADOConn.TableExists(msUniqueID) Then
        oADOConn.ExecuteNonQuery("DROP TABLE [" & msUniqueID & "]")
      End If
      oADOConn.Close()
      oADOConn.Dispose()
      ' Clearing the variable after a normal close keeps the Finally block from disposing it
      ' twice. After an exception, Finally still disposes it.
      oADOConn = Nothing
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    Finally
      If oADOConn IsNot Nothing Then oADOConn.Dispose()
    End Try
  End Sub

  'INPUT/OUTPUT NAVIGATION
  Public Overrides Sub SetTimeFrames(ByVal nNumPCs As Short, ByRef anPeriodicity() As enuPeriodicity, ByRef anCompression() As Short)
    Dim sNativeInfo As String = String.Empty
    Try
      Dim oPeriod As CPeriod
      Dim nIndex As Integer

      ' The timeframes are keyed by CPeriod, with a CPeriod instance as the comparer, so they are
      ' kept in that comparer's order.
      mcolTimeframes = New SortedList(New CPeriod, nNumPCs)
      For nIndex = 0 To nNumPCs - 1
        oPeriod = New CPeriod(anPeriodicity.GetValue(nIndex), anCompression.GetValue(nIndex))
        mcolTimeframes.Add(oPeriod, oPeriod)
      Next
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
  End Sub

  '  'PARAMETER SETTING
  Public Overrides Sub GetParameterList(ByVal colList As System.Collections.SortedList)
    Dim sNativeInfo As String = String.Empty
    Try
      'no parameters
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
  End Sub

  Public Overrides Sub SetParameters(ByVal colList As System.Collections.SortedList, ByVal bResetTraining As Boolean)
    Dim sNativeInfo As String = String.Empty
    Try
      'no parameters
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
  End Sub

  '  'BLOCK CONNECTION
  Public Overrides Sub SetBlocks(ByVal sBaseStrategy As String, ByVal asBaseUniqueID() As String, ByVal asStrategy() As String, ByVal asUniqueID() As String, ByVal nIndex As Integer, ByVal bSaveSettings As Boolean)
    Dim sNativeInfo As String = String.Empty
    Try
      'NO BLOCKS
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
  End Sub

  '  'ENGINE
  Public Overrides Sub Plot(ByVal sUniqueID As String, ByVal sName As String, ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal oSymbol As INSSymbol, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByVal oPlot As CSystemPlotExBase, ByVal oDisplaySettings As INSDisplaySettings, ByRef tSettings As TypeAnalyzeSettings)
    Dim sNativeInfo As String = String.Empty
    Try
      'not used
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
  End Sub

  ''' <summary>
  ''' A left click with shift value 0 calls DoAssistant; a left click with shift value 1 calls
  ''' DoVoteProbe. Other combinations do nothing.
  ''' </summary>
  Public Overrides Sub ClickVote(ByVal nButton As Short, ByVal nShift As Short, ByVal sStrategyID As String, ByVal sBlockID As String, ByVal oDP As CNSDPBase, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As INSSymbol, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lRec As Integer, ByVal sStrategyPath As String)
    Dim sNativeInfo As String = String.Empty
    Try
      If nButton = 1 And nShift = 0 Then
        'get assistance
        DoAssistant()
      ElseIf nButton = 1 And nShift = 1 Then
        'do a vote probe
        DoVoteProbe()
      End If
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
  End Sub

  Public Overrides Sub ClickTrack(ByVal nButton As Short, ByVal nShift As Short, ByVal sUniqueID As String, ByVal oDP As CNSDPBase, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tSettings As TypeAnalyzeSettings, ByVal sName As String, ByVal nType As enuTrackType)
    Dim sNativeInfo As String = String.Empty
    Try
      'this block has no tracks
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
  End Sub

  'RUN-TIME OPERATIONS
  Public Overrides Sub Analyze(ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal bOptimize As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As INSSymbol, ByVal oResult As CVotingResultBase, ByRef oSignals As CVotingSignalsBase, ByRef anScoreLong() As Short, ByRef anScoreShort() As Short)
    Dim sNativeInfo As String = String.Empty
    Try
      Dim oPeriod As CPeriod
      Dim nEndRec As Short

      nEndRec = CShort(lStartRec) + CShort(lNumRec) - 1
      oPeriod = New CPeriod(nPeriodicity, nCompression)
      DoAnalyze(oDP, oPeriod, lStartRec, nEndRec, bOptimize, oSymbol, oSignals, Nothing, -1, tSettings.dBTEndDate)
      ' Sets the optimized flag only when NeedToOptimize judges it due from the settings date and
      ' the force flag; it never clears the flag.
      If CStrategyBlockUtils.NeedToOptimize(tSettings, mdSettingsDate, tSettings.bForceFullOptimization) Then
        tSettings.bOptimized = True
      End If
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
  End Sub

#Region " Private Functions "

  ''' <summary>
  ''' Picks the canned settings and knowledge base for a symbol type. Invalid, stock and option
  ''' symbols use the stock group, funds use the fund group, and forex, future and index symbols use
  ''' the futures entry at nCommodity. The result is False when no knowledge base was loaded for
  ''' that group.
  ''' </summary>
  Friend Function GetSymbolKBAndCmdty(ByVal nSymbolType As enuSymbolType, ByRef tCannedSettings As TypeCannedSettings, ByRef oARM2KB As CARM2KB, ByVal nCommodity As Short) As Boolean
    Select Case nSymbolType
      Case enuSymbolType.enuSymbolTypeInvalid, enuSymbolType.enuSymbolTypeStock, enuSymbolType.enuSymbolTypeOption, enuSymbolType.enuSymbolTypeOption, enuSymbolType.enuSymbolTypeOption
        ' Structure assignment copies the fields, but the atKBLookup array reference is shared
        ' with the block's own copy.
        tCannedSettings = mtStocks
        oARM2KB = moStocksKB
      Case enuSymbolType.enuSymbolTypeFund
        tCannedSettings = mtFunds
        oARM2KB = moFundsKB
      Case enuSymbolType.enuSymbolTypeForex, enuSymbolType.enuSymbolTypeFuture, enuSymbolType.enuSymbolTypeIndex
        tCannedSettings = matFutures(nCommodity)
        oARM2KB = moFuturesKB
      Case enuSymbolType.enuSymbolTypeFuture, enuSymbolType.enuSymbolTypeIndex, enuSymbolType.enuSymbolTypeOption
        tCannedSettings = mtStocks
        oARM2KB = moStocksKB
      Case Else
        MsgBox(TL("Invalid symbol type - ARM2 KB block requires a symbol type that is either Future or Equity."))
        GetSymbolKBAndCmdty = False
        Exit Function
    End Select

    GetSymbolKBAndCmdty = (oARM2KB IsNot Nothing)
  End Function

  ''' <summary>
  ''' The futures array is copied into a new array before it goes to the control.
  ''' </summary>
  Friend Sub InitUI(ByVal sStrategyPath As String, ByVal oCtl As ctlBlockARM2R2)
    Dim atFutures() As TypeCannedSettings
    ReDim atFutures(matFutures.Length - 1)
    matFutures.CopyTo(atFutures, 0)
    oCtl.Initialize(sStrategyPath, msUniqueID, mtStocks, atFutures, mtFunds)
  End Sub

  ''' <summary>
  ''' Serializes the settings into in-memory CIni objects before and after reading the control. The
  ''' block becomes dirty only if the two differ, and it stays dirty if it already was.
  ''' </summary>
  Friend Sub GetValuesFromUI(ByVal oCtl As ctlBlockARM2R2)
    Dim oIniStart As New CIni
    Dim oIniEnd As New CIni
    SaveINISettings(oIniStart)
    oCtl.GetValues(mtStocks, matFutures, mtFunds)
    SaveINISettings(oIniEnd)
    mbDirty = mbDirty Or ((oIniEnd.CompareTo(oIniStart) <> 0))
  End Sub

#Region " Analysis "

  ''' <summary>
  ''' Runs only for symbol types ARM2 is authorized for and for time-based periods. It collects
  ''' every track's signals and statistics up to nEndRec. It then scores each voted signal within
  ''' lStartRec to nEndRec and publishes the kept signals. When nProbeRec is a record number, it
  ''' also returns that record's knowledge base output in tARM2Probe.
  ''' </summary>
  Private Sub DoAnalyze(ByVal oDP As COTDPBase, ByVal oPeriod As CPeriod, ByVal lStartRec As Integer, ByVal nEndRec As Integer, ByVal bOptimize As Boolean, ByVal oSymbol As INSSymbol, _
   ByRef oSignals As CVotingSignalsBase, ByRef tARM2Probe As CARM2KB.ARM2_KBOutput, ByVal nProbeRec As Integer, _
   ByVal dBTEndDate As Date)
    Dim oARM2KB As CARM2KB
    Dim tCannedSettings As TypeCannedSettings
    Dim nCmdty As Short
    Dim tSigInfo As TypeTrack
    Dim alNoSignalList() As Integer
    Dim asSystem() As String
    Dim anSysSig()() As Integer
    Dim atSysStats() As TypeSysStats
    Dim anARMRec() As Integer
    Dim anARMSig() As Integer
    Dim anARMScore() As Short
    Dim tARM2KBOutput As CARM2KB.ARM2_KBOutput
    Dim afParm() As Single = {1}
    Dim nNumSystems As Integer
    Dim nSystem As Integer
    Dim nToday As Integer
    Dim sSystem As String
    Dim nCurrRec As Integer
    Dim afOpen() As Single
    Dim afClose() As Single
    Dim afHigh() As Single
    Dim afLow() As Single
    Dim afVol() As Single
    Dim anSPS() As Integer
    Dim anSPV() As Integer
    Dim anMPS() As Integer
    Dim anMPV() As Integer
    Dim anLPS() As Integer
    Dim anLPV() As Integer
    Dim oparentDP As COTDPBase

    'do analysis
    oparentDP = oDP
    If goSecurity.AuthorizedARM2(oDP.SymbolType) AndAlso CPeriod.IsTimeBased(oPeriod.Periodicity) Then
      ' Gathers the records and values of the voted signals for this period; with no signals,
      ' nothing is published.
      tSigInfo = New TypeTrack(oSignals, oPeriod, alNoSignalList, alNoSignalList)
      If tSigInfo.nNumSignals <> 0 Then
        'get systems voting on this symbol
        Dim nNumTracks As Integer = oSignals.NumTracks(oPeriod.Periodicity, oPeriod.Compression)

        ReDim anSysSig(nNumTracks - 1)
        ReDim asSystem(nNumTracks - 1)
        ReDim atSysStats(nNumTracks - 1)
        ' Scores are indexed by record number, so the array covers records 0 to nEndRec.
        ReDim anARMScore(nEndRec)
        nNumSystems = 0
        For nSystem = 0 To nNumTracks - 1
          ' Tracks with no signals in range are skipped without advancing nNumSystems, so the
          ' arrays stay packed. Only entries 0 to nNumSystems-1 are valid.
          If Not oSignals.TrackSignalsRange(oPeriod.Periodicity, oPeriod.Compression, CShort(nSystem), 0, nEndRec + 1, sSystem, False, False, 0, 0, anSysSig(nNumSystems), 0) > 0 Then Continue For

          'correct for obsolete uniqueids using mid$ [DUMMY_PPO-16761e654ef$:A] and we want "DUMMY_PPO"
          If sSystem.LastIndexOf("-"c) >= 0 Then
            asSystem(nNumSystems) = Mid$(sSystem, 1, sSystem.LastIndexOf("-"c))
          Else
            asSystem(nNumSystems) = sSystem
          End If
          'correct for direction, ie don't return PPOS, just PPO
          If sSystem.LastIndexOf(":"c) >= 0 Then
            sSystem = asSystem(nNumSystems)
            asSystem(nNumSystems) = Mid$(sSystem, 1, sSystem.LastIndexOf(":"c))
          End If
          oSignals.TrackStatistics(oPeriod.Periodicity, oPeriod.Compression, CShort(nSystem), dBTEndDate, atSysStats(nNumSystems))
          nNumSystems += 1
        Next nSystem


        'get the symbol's commodity index
        nCmdty = CARM2KB.GetCommodityIndex(oSymbol.Commodity)
        ' With no usable knowledge base, the vote line is cleared to zero signals and analysis
        ' ends.
        If Not GetSymbolKBAndCmdty(oDP.SymbolType, tCannedSettings, oARM2KB, nCmdty) Then
          oSignals.SetVoteLine(oPeriod.Periodicity, oPeriod.Compression, oDP.NumRec, 0, Nothing, Nothing, Nothing, Nothing, Nothing)
          Exit Sub
        End If
        'Load pivot point history
        afOpen = oDP.ArrOpen
        afClose = oDP.ArrClose
        afHigh = oDP.ArrHigh
        afLow = oDP.ArrLow
        afVol = oDP.ArrVolume
        ' For each term, ArrayIntegerData(0) holds price pivots and ArrayIntegerData(1) holds
        ' volume pivots. The parameter array {1} is passed unchanged.
        anSPS = oparentDP.GetDPCalculation(enuDPCalculationType.enuDPCalculationTypePivotPoints, enuTerm.enuTermShort, afParm).ArrayIntegerData(0)
        anMPS = oparentDP.GetDPCalculation(enuDPCalculationType.enuDPCalculationTypePivotPoints, enuTerm.enuTermMedium, afParm).ArrayIntegerData(0)
        anLPS = oparentDP.GetDPCalculation(enuDPCalculationType.enuDPCalculationTypePivotPoints, enuTerm.enuTermLong, afParm).ArrayIntegerData(0)
        'Load volume pivot point history
        anSPV = oparentDP.GetDPCalculation(enuDPCalculationType.enuDPCalculationTypePivotPoints, enuTerm.enuTermShort, afParm).ArrayIntegerData(1)
        anMPV = oparentDP.GetDPCalculation(enuDPCalculationType.enuDPCalculationTypePivotPoints, enuTerm.enuTermMedium, afParm).ArrayIntegerData(1)
        anLPV = oparentDP.GetDPCalculation(enuDPCalculationType.enuDPCalculationTypePivotPoints, enuTerm.enuTermLong, afParm).ArrayIntegerData(1)
        For nCurrRec = 0 To tSigInfo.nNumSignals - 1
          nToday = tSigInfo.anRec(nCurrRec)
          ' Signals before lStartRec still contributed to the track data above but are not scored.
          If lStartRec <= nToday And nToday <= nEndRec Then
            AnalyzeDay(oDP.Date(nToday), afOpen, afClose, afHigh, afLow, afVol, nToday, nEndRec, anSPS, anMPS, anLPS, anSPV, anMPV, anLPV, bOptimize, oSignals, tCannedSettings, oARM2KB, nCmdty, tSigInfo.anSig(nCurrRec), anSysSig, asSystem, atSysStats, nNumSystems, anARMRec, anARMSig, anARMScore, tARM2KBOutput)
            ' During a probe, only the output for the probed record is kept.
            If nProbeRec = nToday Then
              tARM2Probe = tARM2KBOutput
            End If
          End If
        Next nCurrRec

        'Get statistics on votes
        If nProbeRec = -1 Then
          If anARMSig Is Nothing Then
            oSignals.SetVoteLine(oPeriod.Periodicity, oPeriod.Compression, oDP.NumRec, 0, Nothing, Nothing, Nothing, Nothing, Nothing)
          Else
            ' The score array is passed in both score positions.
            oSignals.SetVoteLine(oPeriod.Periodicity, oPeriod.Compression, oDP.NumRec, anARMSig.GetLength(0), anARMSig, anARMRec, Nothing, anARMScore, anARMScore)
          End If
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' Chooses the confidence for one voted signal from the systems that agree with it. If the
  ''' confidence is positive, and either optimizing or at least ADVISORCUTOFF, the record and signal
  ''' are appended to anARMRec and anARMSig and the score is stored at anARMScore(nToday). kboutput
  ''' holds the last knowledge base record fetched.
  ''' </summary>
  Private Sub AnalyzeDay(ByVal dToday As Date, ByVal afOpen() As Single, ByVal afClose() As Single, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afVolume() As Single, ByVal nToday As Integer, ByVal nEnd As Integer, ByVal anShortPPivots() As Integer, ByVal anMediumPPivots() As Integer, ByVal anLongPPivots() As Integer, ByVal anShortVPivots() As Integer, ByVal anMediumVPivots() As Integer, ByVal anLongVPivots() As Integer, ByVal bOptimize As Boolean, ByRef oSignals As CVotingSignalsBase, ByVal tCannedSettings As TypeCannedSettings, ByVal oARM2KB As CARM2KB, ByVal nCommodity As Short, ByVal nVotedSig As Integer, ByVal anSysSig()() As Integer, ByVal asSystem() As String, ByRef atSysStats() As TypeSysStats, ByVal nNumSystems As Integer, ByRef anARMRec() As Integer, ByRef anARMSig() As Integer, ByRef anARMScore() As Short, ByRef kboutput As CARM2KB.ARM2_KBOutput)
    Dim nSystem As Integer
    Dim nConfidence As Single = 0
    Dim nCalcConfidence As Single = 0
    Dim sSystemCorrectness As Char
    Dim nParameter As Single
    Dim tCalcKey As CARM2KB.ARM2_CalcKeyOutput = New CARM2KB.ARM2_CalcKeyOutput()
    Dim tPivotPoint As CARM2KB.ARM2_PivotPoint = Nothing
    ' A fresh output object each call, so a probe on a record where no system agrees gets an empty
    ' output rather than Nothing.
    kboutput = New CARM2KB.ARM2_KBOutput()
    Dim aSystemParams() As Single
    Dim oSystem As CSystemBase
    Dim nVotedSigSign As enuSigSign = SigSign(nVotedSig)

    'Optimize with the best system which agrees with the Voted Signal
    For nSystem = 0 To nNumSystems - 1
      'Get this system's signal

      Select Case SigSign(GetSignal(nToday, anSysSig(nSystem), mnTolerance, False))
        Case enuSigSign.enuLong
          'System is correctly BUYISH
          sSystemCorrectness = "L"c
        Case enuSigSign.enuShort
          'System is correctly SELLISH
          sSystemCorrectness = "S"c
        Case Else
          sSystemCorrectness = " "c
      End Select
      'If these guys agree continue.
      'If a system didn't vote in the same direction as the ARM2 signal
      'is correct, it can not be the best, so why bother checking it.
      If nVotedSigSign = SigSign(GetSignal(nToday, anSysSig(nSystem), mnTolerance, False)) Then
        ' Pivot points are computed once per record, and only if at least one system agrees with
        ' the voted signal.
        If tPivotPoint Is Nothing Then
          tPivotPoint = New CARM2KB.ARM2_PivotPoint
          tPivotPoint.GetPivotPionts(nToday, nEnd, afClose, afHigh, afLow, anShortPPivots, anShortVPivots, enuTerm.enuTermShort)
          tPivotPoint.GetPivotPionts(nToday, nEnd, afClose, afHigh, afLow, anMediumPPivots, anMediumVPivots, enuTerm.enuTermMedium)
          tPivotPoint.GetPivotPionts(nToday, nEnd, afClose, afHigh, afLow, anLongPPivots, anLongVPivots, enuTerm.enuTermLong)
        End If

        aSystemParams = atSysStats(nSystem).resParm
        oSystem = gcolAllSystemObjects.Item(asSystem(nSystem))
        nParameter = 0

        ' The period count is used only when the system's first parameter name contains "Periods",
        ' compared case-insensitively; otherwise 0 is used.
        If oSystem.NumParameters > 0 Then
          'Assume that the first parameter is the period count
          If 0 <> InStr(oSystem.ParameterName(0), "Periods", CompareMethod.Text) Then
            nParameter = aSystemParams(0)
          End If
        End If
        tCalcKey = oARM2KB.CalcKey(nToday, dToday, nParameter, afOpen, afClose, afHigh, afLow, afVolume, tPivotPoint)
        ' No key means no lookup is possible. Because the loop exits as soon as a confidence is
        ' found, nConfidence is still 0 here, so nothing is recorded.
        If tCalcKey Is Nothing Then
          Exit Sub
        End If

        ' The thresholds come from the selected slot: the custom level when nIndex is 0, otherwise
        ' the chosen canned level.
        kboutput = oARM2KB.FetchRecord(asSystem(nSystem), aSystemParams, sSystemCorrectness, enuTerm.enuTermMedium, nCommodity, tCannedSettings.atKBLookup(tCannedSettings.nIndex), tCalcKey)

        ' The zero-sum check avoids division by zero. For example, 45 good and 15 bad hits give
        ' 45/60*100 = 75.
        If Not kboutput Is Nothing AndAlso CShort(kboutput.nGHits + kboutput.nLHits) <> 0 Then
          nCalcConfidence = kboutput.nGHits / (CShort(kboutput.nGHits + kboutput.nLHits)) * 100
          ' nConfidence starts at 0, so the first agreeing system with a positive confidence ends
          ' the loop; later systems are not compared.
          If nCalcConfidence > nConfidence Then
            nConfidence = nCalcConfidence
            'Good coverage for this DP and for the best system, just return.
            Select Case kboutput.skbInfo
            End Select
            Exit For
          End If
        End If
      End If
    Next nSystem
    'Set voted advisor
    If nConfidence > 0 Then
      ' With 75 the signal is kept; with 55 it is kept only while optimizing.
      If bOptimize Or nConfidence >= ADVISORCUTOFF Then
        ' Both lists grow by one per kept signal; ReDim Preserve to the current length adds one
        ' slot at the end.
        If anARMRec Is Nothing Then
          ReDim anARMRec(0)
          ReDim anARMSig(0)
        Else
          ReDim Preserve anARMRec(anARMRec.GetLength(0))
          ReDim Preserve anARMSig(anARMSig.GetLength(0))
        End If
        anARMRec(anARMRec.GetLength(0) - 1) = nToday
        anARMSig(anARMSig.GetLength(0) - 1) = nVotedSig
        ' The Single confidence is stored into a Short score at the signal's record index.
        anARMScore(nToday) = nConfidence
      End If
    End If
  End Sub

#End Region

#End Region

#Region " Public Functions - Run-Time Operations "

  Private Sub DoAssistant()
  End Sub

  Private Sub DoVoteProbe()
  End Sub

#End Region

#Region " Mangage Custom ARM2R2KB Classes "

  ''' <summary>
  ''' Replays the analysis from record 0 to nRec with nRec as the probe record, so the vote line is
  ''' not changed. The knowledge base output for nRec then goes to the probe control. That output
  ''' stays Nothing if nRec is not a voted signal or analysis stops early.
  ''' </summary>
  Friend Sub SetupVoteProbe(ByRef oARMR2Probe As ctlBlockARM2R2Probe, ByVal oDP As CNSDPBase, ByVal dBTEndDate As Date, ByVal oSignals As CVotingSignalsBase, ByVal oSymbol As INSSymbol, ByVal nRec As Integer, ByVal nVotedSignal As enuSigSign)
    Dim oARM2KB As CARM2KB.ARM2_KBOutput
    Dim oPeriod As CPeriod

    oPeriod = New CPeriod(oDP.Periodicity, oDP.Compression)
    DoAnalyze(oDP, oPeriod, 0, nRec, False, oSymbol, oSignals, oARM2KB, nRec, dBTEndDate)

    oARMR2Probe.SetupVoteProbe(oDP, oSignals, nRec, oARM2KB, nVotedSignal)
  End Sub

#End Region

End Class

#End If
