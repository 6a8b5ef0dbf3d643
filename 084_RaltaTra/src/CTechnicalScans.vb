' Loads price history for one symbol at a time into a single reused data object, runs compiled
' scan formulas over it, and manages the formula text files those formulas are compiled from.
' Initialize builds the reusable data object and, except under gbServerScans, sets up the shared
' history cache. Both Evaluate overloads initialize lazily, then call LoadDPData, then run the
' formula on the filled object. LoadDPData picks its source: the shared history file during a full
' OmniScan, otherwise the data feed or the process callback. SaveFormulaToVBAPath writes formula
' text under msVBAPath, Compile asks goIDE to compile a list, and the two delete methods remove
' formula files.
Option Explicit On

Imports System.IO
Imports System.Runtime.InteropServices

Imports EldeLin
Imports OSUtility
Imports OSVBA


''' <summary>
''' Holds one data object (moDP) that every load resets and refills, so each instance serves one
''' symbol at a time.
''' </summary>
Public Class CTechnicalScans

  '---=== PrivateD E C L A R A T I O N S ===---
  Private mbInitialized As Boolean
  ''' <summary>
  ''' Tracked apart from mbInitialized, because Initialize(False) and server scans leave the cache
  ''' file untouched while still marking the instance initialized.
  ''' </summary>
  Private mbCacheFileInitialized As Boolean

  Private mnSymbolType As enuSymbolType
  Private msVBAPath As String
  Private moDP As COTDPBase ' used to evaluate technical criterias

  '---=== I N I T / T E R M I N A T E ===---
  Public Sub New(ByVal nSymbolType As enuSymbolType)
    mnSymbolType = nSymbolType
    ' The lists' formula folders, where the IDE compiles the lists from (VBA\Lists\<list>).
    msVBAPath = UserAppPath & "\VBA\Lists\"
  End Sub

  Public Sub Initialize(bLoadCacheFile As Boolean)

    Dim sFunctName As String = String.Empty

    Try
      ' Resetting first lets Initialize be called again safely; Terminate does nothing unless
      ' mbInitialized is already set.
      Terminate()

      ' OmniScanData History files
      If Not gbServerScans Then
        If bLoadCacheFile Then
          InitializeCacheFile()
        End If
      End If

      ' Without a data manager the method returns with mbInitialized still False, so the next
      ' Evaluate or Compile call tries to initialize again.
      If goDPMgr Is Nothing Then Exit Sub
      ' Creates a template object on a fixed stock symbol with a daily period of 1. LoadDPData
      ' later points it at the requested symbol with SetSymbol and replaces its bars.
      Dim oDP As IOTDP = goDPMgr.CreateDP("DELL", "US", "NASDAQ", enuSymbolType.enuSymbolTypeStock, New CPeriod(enuPeriodicity.enuPeriodDaily, 1))
      moDP = oDP
      mbInitialized = True

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sFunctName)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
               "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sFunctName, False)
    End Try
  End Sub

  Private Sub InitializeCacheFile()

    TerminateCacheFile()

    ' The shared history file is initialized on every call. It is only created or loaded during a
    ' full OmniScan.
    goOneHistoryFile.Initialize(True)

    If IsFullOmniScan() Then
      If Not goOneHistoryFile.Exists Then
        goOneHistoryFile.Create()
      ElseIf Not goOneHistoryFile.Loaded Then
        goOneHistoryFile.Load()
      End If
    End If

    ' Set even when no full OmniScan is running, so Evaluate does not call this method again for
    ' that instance.
    mbCacheFileInitialized = True
  End Sub

  Public Sub Terminate()

    Dim sFunctName As String = String.Empty

    Try
      If Not mbInitialized Then Exit Sub

      TerminateCacheFile()
      mbInitialized = False

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sFunctName)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
               "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sFunctName, False)
    End Try
  End Sub

  Private Sub TerminateCacheFile()
    ' Only a cache that this instance set up is terminated, and never under server scans.
    If mbCacheFileInitialized AndAlso Not gbServerScans Then
      goOneHistoryFile.Terminate()
    End If
    mbCacheFileInitialized = False
  End Sub

  '---=== P R O P E R T I E S ===---
  Public ReadOnly Property IsInitialized() As Boolean
    Get
      Const cFunctName As String = "IsInitialized"
      Dim sFunctName As String = String.Empty

      Try
        Return mbInitialized
      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sFunctName)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
                 "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sFunctName, False)
      End Try
    End Get
  End Property

  '---=== M E T H O D S ===---
  Public Function Evaluate(tSymbol As TypeSymbol, oFormula As OSVBA.CVBATechnicalFormula) As Boolean

    Const cFunctName As String = "Evaluate"
    Dim sFunctName As String = String.Empty

    Try
      If Not mbInitialized Then Call Initialize(True)
      ' Needed after Initialize(False), as called from Compile and SaveFormulaToVBAPath, or under
      ' gbServerScans, because Initialize then skips the cache. InitializeCacheFile itself does
      ' not check gbServerScans.
      If Not mbCacheFileInitialized Then Call InitializeCacheFile()

      If Not IsFullOmniScan() Then goProcess.ProcessMajor = TL(tSymbol.sSymbol & ": Evaluating technical criterias...")

      Dim oDP As COTDPBase
      ' bForceLoadRegular is False, so a full OmniScan reads from the history file. The bar count
      ' passed here matters only on the regular path.
      If Not LoadDPData(tSymbol, goOneHistoryFile.MaxNumBars, False, oDP) Then Return False

      ' Covers every loaded bar; with NumRec = 300 the formula runs over indexes 0 through 299. If
      ' the catch logs an error, the function falls through and returns the Boolean default,
      ' False.
      Return oFormula.Evaluate(oDP, 0, oDP.NumRec - 1, goIndiLib, False)

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sFunctName)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
               "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sFunctName, False)
    End Try
  End Function

  Public Function Evaluate(tSymbol As TypeSymbol, oFormula As OSVBA.CVBAFuncFloat, ByRef fValue As Single) As Boolean

    Const cFunctName As String = "Evaluate"
    Dim sFunctName As String = String.Empty

    Try
      If Not mbInitialized Then Call Initialize(True)
      If Not mbCacheFileInitialized Then Call InitializeCacheFile()

      If Not IsFullOmniScan() Then goProcess.ProcessMajor = TL(tSymbol.sSymbol & ": Calculating sort value...")

      Dim oDP As COTDPBase
      If Not LoadDPData(tSymbol, goOneHistoryFile.MaxNumBars, False, oDP) Then Return False

      Dim fData() As Single
      If Not oFormula.GetFloatData(oDP, goIndiLib, fData) Then Return False
      If fData Is Nothing OrElse fData.Length = 0 Then Return False

      ' The last element is taken as the value for the newest bar; with 250 values, fData(249) is
      ' returned.
      fValue = fData(fData.Length - 1)

      ' NaN or infinite values are rejected, which makes the result False while fValue still holds
      ' that value.
      Return Not (Single.IsInfinity(fValue) Or Single.IsNaN(fValue))

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sFunctName)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
               "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sFunctName, False)
    End Try
  End Function

  Public Sub Compile(ByVal sListName As String, ByRef sCompileErrors As String)

    Dim sFunctName As String = String.Empty

    Try
      ' Compiling needs no history data, so the cache file is not loaded.
      If Not mbInitialized Then Call Initialize(False)

      If goIDE Is Nothing Then Exit Sub

      ' Compile errors are returned to the caller through sCompileErrors, not through an
      ' exception.
      Call goIDE.Compile(enuVBACompileProject.enuCompileLists, sListName, False, False, True, False, Date.MinValue, sCompileErrors)

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sFunctName)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
               "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sFunctName, False)
    End Try
  End Sub

  Public Function SaveFormulaToVBAPath(ByVal sListName As String, ByVal nFormulaType As enuScanFormulaType, _
                                       sFormulaName As String, sFormulaText As String) As Boolean

    Dim oStreamWriter As StreamWriter = Nothing

    Dim sFunctName As String = String.Empty

    Try
      If Not mbInitialized Then Call Initialize(False)

      ' Layout is msVBAPath\<list>\<formula>.txt. An existing file of that name is overwritten,
      ' not appended to.
      Dim sPathName As String = msVBAPath & "\" & sListName
      If Not Directory.Exists(sPathName) Then Call Directory.CreateDirectory(sPathName)

      oStreamWriter = New StreamWriter(sPathName & "\" & sFormulaName & ".txt", False)

      Dim sText As String
      ' Each formula type gets its own header line. Newlines are turned into spaces so the whole
      ' formula sits on one Return line, e.g. "A >" + newline + "B" becomes "Return A > B".
      ' enuInvalid and enuNone fall to the last branch, which writes no header.
      If nFormulaType = enuScanFormulaType.enuTechnicalFormula Then
        sText = "#TechnicalFormula" & vbNewLine & "Return " & sFormulaText.Replace(vbNewLine, " ")
      ElseIf nFormulaType = enuScanFormulaType.enuFloatArray Then
        sText = "#Float" & vbNewLine & "Return " & sFormulaText.Replace(vbNewLine, " ")
      ElseIf nFormulaType = enuScanFormulaType.enuBoolArray Then
        sText = "#Boolean" & vbNewLine & "Return " & sFormulaText.Replace(vbNewLine, " ")
      Else
        sText = "Return " & sFormulaText.Replace(vbNewLine, " ")
      End If
      oStreamWriter.Write(sText)
      oStreamWriter.Close()

      Return True

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sFunctName)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
               "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sFunctName, False)
    Finally
      ' Closes the writer when an exception skipped the Close above; on the normal path the writer
      ' has already been closed once.
      If oStreamWriter IsNot Nothing Then oStreamWriter.Close()
    End Try
  End Function

  Public Sub DeleteList(oList As CSymbolList)

    Dim sFunctName As String = String.Empty

    Try
      ' Does not call Initialize, because it needs only msVBAPath, which the constructor sets.
      Dim oDirInfo As New DirectoryInfo(msVBAPath & oList.ListFileName & "\")
      If Not oDirInfo.Exists Then Exit Sub

      ' Only files named <ListFileName>_*.txt are deleted. Other files in the folder are left in
      ' place.
      Dim oFileInfo() As FileInfo = oDirInfo.GetFiles(oList.ListFileName & "_*.txt")
      For LoopIndex As Integer = 0 To oFileInfo.Length - 1
        File.Delete(oFileInfo(LoopIndex).FullName)
      Next LoopIndex

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sFunctName)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
               "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sFunctName, False)
    End Try
  End Sub

  Public Sub DeleteAllTechnicalFormulaLists()

    Dim sFunctName As String = String.Empty

    Try
      Dim oDirInfo As New DirectoryInfo(msVBAPath)
      If Not oDirInfo.Exists Then Exit Sub

      ' GetFiles without a search option lists only the top folder, so .txt files in list
      ' subfolders are not deleted here.
      Dim oFileInfo() As FileInfo = oDirInfo.GetFiles("*.txt")
      For LoopIndex As Integer = 0 To oFileInfo.Length - 1
        Try
          ' A file that cannot be deleted for lack of access is skipped, so the remaining files
          ' are still deleted.
          File.Delete(oFileInfo(LoopIndex).FullName)
        Catch ex As UnauthorizedAccessException
          ' just go to next
        End Try
      Next LoopIndex

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sFunctName)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
               "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sFunctName, False)
    End Try
  End Sub

  Public Function LoadDPData(tSymbol As TypeSymbol, nNumBarsToLoad As Integer, _
                             bForceLoadRegular As Boolean, ByRef oDP As COTDPBase) As Boolean

    Const cFunctName As String = "LoadDPData"
    Dim sFunctName As String = String.Empty

    Try
      Dim dtCurrDate As Date
      ' A fixed market date or lab mode uses the program's own clock (OT_Now); otherwise the
      ' system clock is used.
      If (goProfile IsNot Nothing AndAlso goProfile.FixedMarketDate) Or goGlobals.LabModeBegin Then
        dtCurrDate = goGlobals.OT_Now
      Else
        dtCurrDate = Date.Now
      End If

      If IsFullOmniScan() AndAlso Not bForceLoadRegular Then
        '------------------------------------------------------
        ' OMNISCAN FULL SCAN from OneHistory file
        '------------------------------------------------------
        If Not goOneHistoryFile.Loaded Then goOneHistoryFile.Load()

        Dim pDates() As Date, pOpens() As Single, pHighs() As Single, pLows() As Single, _
            pCloses() As Single, pVolumes() As Single, pAuxillary() As Single, nNumBars As Integer

        ' Always requests MaxNumBars bars, whatever nNumBarsToLoad is.
        If Not goOneHistoryFile.LoadHistory(tSymbol, dtCurrDate, goOneHistoryFile.MaxNumBars, pDates, pOpens, pHighs, pLows, _
                                            pCloses, pVolumes, pAuxillary, nNumBars) Then Return False

        ' Compares calendar days (TotalDays) between the reference date and the date of the last
        ' loaded bar. With a threshold of 3, a reference date on Monday and a last bar on the
        ' previous Thursday give 4 days, so the symbol is rejected.
        If goGlobals.OmniScanFilterTradingDays >= 0 Then

          Dim dtCurrDateTmp As Date
          If (goProfile IsNot Nothing AndAlso goProfile.FixedMarketDate) Or goGlobals.LabModeBegin Then
            dtCurrDateTmp = dtCurrDate.Date
          Else
            dtCurrDateTmp = gdStocksLastCompleteDate.Date
          End If

          Dim tsElapsed As TimeSpan = dtCurrDateTmp.Subtract(pDates(nNumBars - 1).Date)
          If tsElapsed.TotalDays > goGlobals.OmniScanFilterTradingDays Then
            Return False
          End If
        End If

        ' Re-targets the shared object and clears earlier calculations and bars before adding new
        ' ones, so results from the previous symbol do not mix in.
        moDP.SetSymbol(tSymbol.sSymbol, tSymbol.sCountry, tSymbol.sExchange, tSymbol.nType)
        moDP.OptionData = New COptionable(tSymbol.sSymbol, tSymbol.sCountry, tSymbol.sExchange)
        Call moDP.RemoveCalculations(True)
        Call moDP.SetNumRec(0)
        Call moDP.AddBarsToDP(nNumBars, pOpens, pHighs, pLows, pCloses, pVolumes, pDates, pAuxillary, _
                              True, False)

        ' oDP is the shared moDP, not a copy, so the next load for another symbol overwrites what
        ' a caller is holding.
        oDP = moDP
      Else
        '------------------------------------------------------
        ' Regular OMNISCAN LIST or Regular DEFAULT scan (GROUP TRADER -- NO OMNISCAN)
        '------------------------------------------------------
        Dim nNumBars As Integer, dtDates() As Date, pOpens() As Single, pHighs() As Single, _
            pLows() As Single, pCloses() As Single, pVolumes() As Single, pAuxillary() As Single
        ' With the OmniData feed and goDBCD set, bars come from LoadHistory and are split into
        ' arrays. Otherwise the process callback fills the arrays directly and leaves pAuxillary
        ' unset.
        If goGlobals.OmniDataFeedSelected AndAlso Not goDBCD Is Nothing Then
          Dim uBars() As TypeBar
          ' Uses OT_Now and nNumBarsToLoad, not the dtCurrDate chosen above.
          If Not LoadHistory(tSymbol, goGlobals.OT_Now, nNumBarsToLoad, uBars, nNumBars) Then Return False
          ConvertBarsToArrays(uBars, nNumBars, dtDates, pOpens, pHighs, pLows, pCloses, pVolumes, _
                              pAuxillary)
        Else
          If Not goOTProcessCallback.LoadOTDataArrays(tSymbol.sSymbol, tSymbol.sCountry, tSymbol.nType, _
                                                      goGlobals.OT_Now, nNumBarsToLoad, nNumBars, _
                                                      dtDates, pOpens, pHighs, pLows, pCloses, _
                                                      pVolumes) Then Return False
        End If

        moDP.SetSymbol(tSymbol.sSymbol, tSymbol.sCountry, tSymbol.sExchange, tSymbol.nType)
        moDP.OptionData = New COptionable(tSymbol.sSymbol, tSymbol.sCountry, tSymbol.sExchange)
        Call moDP.RemoveCalculations(True)
        Call moDP.SetNumRec(0)
        Call moDP.AddBarsToDP(nNumBars, pOpens, pHighs, pLows, pCloses, pVolumes, dtDates, _
                              pAuxillary, True, False)
        oDP = moDP
      End If

      ' A load that produced no bars counts as failure, so callers can index oDP.NumRec - 1 safely
      ' after a True result.
      If oDP Is Nothing OrElse oDP.NumRec = 0 Then Return False

      Return True
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sFunctName)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
               "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sFunctName, False)
    End Try
  End Function

  ''' <summary>
  ''' Selects the header line that SaveFormulaToVBAPath writes. Only values 1 to 3 get a header.
  ''' </summary>
  Public Enum enuScanFormulaType As Integer
    enuInvalid = 0
    enuTechnicalFormula = 1
    enuFloatArray = 2
    enuBoolArray = 3
    enuNone = 4
  End Enum
End Class
