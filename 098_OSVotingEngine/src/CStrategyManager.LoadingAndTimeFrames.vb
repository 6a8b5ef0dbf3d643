' Loads the profile's strategy files into the manager, verifies and compiles them, checks the
' symbols their blocks use against the profile, and keeps per-strategy timeframe enable flags.
' LoadStrategies takes the current strategy keys as file paths and resets the manager. It drops
' paths whose file no longer exists and hands the rest to the loading step, which fills a
' SortedList keyed by strategy name. It then initialises the manager through InitStrategy and
' validates block symbols into matSymbols. Timeframe flags live in the profile ini under section
' "TimeFrameEnabled_<strategy>", keyed by period description, and are mirrored into the strategy's
' .ots ini only while mbLoadingStrategies is False.
Imports System.Collections.Generic
Imports EldeLin.modGlobals
Imports EldeLin.modLocalize
Imports EldeLin.modOTError
Imports OSUtility.modUtilityMain
Imports OSUtility.modUtility
Imports EldeLin.modMain
Imports OSUtility.modAppUtils
Imports EldeLin.modUtilityASystem
Imports EldeLin.modUtilityCTypes
Imports EldeLin.CStrategyBlockBase.enuTypePersistData
Imports System.IO
Imports System.Runtime.Remoting
Imports System.Runtime.InteropServices
Imports EldeLin
Imports OSUtility
Imports System.Data.OleDb
Imports EldeLin.modLogUtils
Imports OSVBA.modGlobals
Imports dao
Imports OSUtility.modUtilityA
Imports OSVBA
Imports OSUtility.modPortfolioData
Imports EldeLin.modDataUtils
Imports OSUtility.modStatistics
Imports EldeLin.CStrategyBlockBase.enuStrategyOptimizationMode
Imports Microsoft.Win32

Partial Public Class CStrategyManager
  Inherits CStrategyBlockBase

  ''' <summary>
  ''' Opens one strategy file twice, as a DAO database and as an OleDb connection, validates it
  ''' unless its path is already in colValidStrategies, and adds it to colStrategies keyed by file
  ''' name. Strategies that are not enabled only have their scripts cleaned; invalid ones are
  ''' cleaned, disabled and logged. This method never adds to colValidStrategies, so that list only
  ''' saves validation for paths the caller already put there.
  ''' </summary>
  Private Function LoadVerifyCompileStrategy(ByVal sStrategyPath As String,
                                             ByVal sBestStrategy As String,
                                             ByRef colValidStrategies As ArrayList,
                                             ByRef colStrategies As SortedList) As Boolean
    ' Becomes True only when the compile branch runs; it is the function's result.
    Dim bStrategyCompiled As Boolean = False


    ' nStep records how far the method got, so the failure log shows which call threw.
    Dim nStep As Int32
    Dim oDB As dao.Database
    Dim oADOConn As OleDbConnection
    Dim sStrategy As String = ""
    Try

      nStep = 2
      ' With no DB engine the method returns False before touching either collection or the file.
      If goDBEngine() Is Nothing Then
        Return False
      End If
      ' The file name without extension is the strategy name, e.g. "C:\S\Trend.ots" gives "Trend";
      ' it keys colStrategies and the enable, clean and disable calls.
      sStrategy = Path.GetFileNameWithoutExtension(sStrategyPath)

      nStep = 3
      If IsStrategyEnabled(sStrategy) Then
        nStep = 4
        oDB = goDBEngine.OpenDatabase(sStrategyPath, False, False, Nothing)
        ' The OleDb data source is the DAO database's Name, so both handles point at the same
        ' file; Mode=Share Deny None lets the second open succeed while DAO still holds it.
        oADOConn = New OleDbConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & oDB.Name)

        oADOConn.Open()


        Dim oStrategy As CStrategyMain
        Dim bValidStrategy As Boolean
        'See if we already verified this strategy script
        If Not colValidStrategies.Contains(sStrategyPath) Then
          nStep = 5
          ' Validation runs only for paths not already listed; a listed path is taken as valid
          ' without reopening any checks.
          bValidStrategy = ValidateStrategySystems(sStrategyPath, "", False, oDB, oADOConn)
        Else
          bValidStrategy = True
        End If
        If bValidStrategy Then
          nStep = 6
          UpdateTimeFrameEnabledData(sStrategy, oDB)

          nStep = 7

          'Extract the last change date for the settings from the .ots
          Dim dScriptTimeSaved As Date = CStrategyMain.GetSettingsDateFromDB(sStrategyPath, String.Empty, oDB)

          ' The compile decision uses the settings save date rounded to whole seconds. Both
          ' branches add the strategy the same way; only this one also compiles it and sets the
          ' return flag.
          If goIDE.MustCompileProject(sStrategy, enuVBACompileProject.enuCompileStrategies, True, RoundDateToSeconds(dScriptTimeSaved), New List(Of String)) Then
            oStrategy = AddStrategy(sStrategyPath, oDB, oADOConn, True)
            oStrategy.CompileStrategy(sStrategy, True, False)
            bStrategyCompiled = True
          Else
            'Simply add the strategy w/o setting the settings. We'll set the settings later when it's necessary (client will be calling InitStrategy() )
            oStrategy = AddStrategy(sStrategyPath, oDB, oADOConn, True)
          End If
          nStep = 8
          ' SortedList.Add throws on a duplicate key, so two files with the same name end in the
          ' catch below, which logs and rethrows.
          colStrategies.Add(sStrategy, oStrategy)

        End If
        ' Both handles are released on the valid and the invalid path before any cleanup or
        ' disabling runs.
        oADOConn.Close()
        oADOConn.Dispose()
        oADOConn = Nothing
        oDB.Close()
        oDB = Nothing
        If bValidStrategy = False Then
          nStep = 9
          'Clean/delete the script
          CleanStrategyScripts(sStrategy)
          nStep = 10
          DisableStrategy(sStrategy)
          Log("[Info] Disabled strategy: " & sStrategy)
        End If
      Else
        ' A disabled strategy is neither opened nor added to colStrategies; only its scripts are
        ' cleaned.
        nStep = 11
        'Clean/delete the script
        CleanStrategyScripts(sStrategy)
      End If

    Catch ex As Exception
      ' The log carries the step, both best-strategy values and whichever handles were already
      ' open; either may still be Nothing if the failure came before step 4.
      Log("LoadVerifyCompileStrategy failure. Step=" & nStep & vbNewLine &
          vbTab & "Strategy=" & sStrategy & ", BestStrategy Saved=" & sBestStrategy & ", BestStrategy Current=" & BestStrategy & vbNewLine &
          vbTab & "oDB-" & If(oDB Is Nothing, "", oDB.Name) & vbTab & "ADO-" & If(oADOConn Is Nothing, "", oADOConn.ConnectionString))
      ' Releases only the handles that were actually opened, then rethrows to the caller.
      If oADOConn IsNot Nothing Then oADOConn.Dispose()
      If oDB IsNot Nothing Then oDB.Close()
      Throw ex
    End Try

    ' False here covers invalid, disabled and up-to-date strategies alike; it does not mean
    ' failure.
    Return bStrategyCompiled
  End Function

  ''' <summary>
  ''' Returns the text listing strategies whose symbols are missing from the profile. It returns
  ''' Nothing when there are none or when validation is off, and String.Empty whenever the OmniData
  ''' feed is selected. Exceptions the native filter rejects propagate; filtered ones are logged and
  ''' leave the default Nothing.
  ''' </summary>
  Public Function LoadStrategies(ByVal sProfilePath As String, ByVal nProfileMode As enuProfileMode, ByVal oSymbol As INSSymbol, ByVal bValidateStrategySymbols As Boolean) As String Implements IStrategyManager.LoadStrategies
    Dim colStrategies As SortedList = New SortedList
    Dim sStrategy As String = Nothing
    Dim sBestStrategy As String = Nothing
    Dim nStep As Int32
    Dim sStrategyListForBadSymbols As String = Nothing   'List of BAD symbols
    Dim astTypeStrategyRecord() As TypeStrategyRecord
    Dim sProfileName As String
    Const sPROC As String = ""
    Dim oSymbol2 As INSSymbol
    Dim sError As String = ""
    Try

      Try
        gbCacheExits = False

        nStep = 1

        ' SaveStrategyTimeFrames reads this flag to skip .ots writes during loading. It is cleared
        ' only on the normal path after InitStrategy, not in the catch blocks.
        mbLoadingStrategies = True

        Dim colStrategiesToLoad As New ArrayList
        Dim bCompileError As Boolean
        ' The keys are snapshotted before Reset because they are the file paths to reload.
        For nIndex As Int32 = 0 To mcolStrategies.Count - 1
          colStrategiesToLoad.Add(mcolStrategies.GetKey(nIndex))
        Next

        Reset()

        nStep = 2

        ' msProfileName later forms the results file path UserAppPath\Results\<name>.otr in
        ' InitStrategy.
        msProfilePath = sProfilePath
        msProfileName = Path.GetFileNameWithoutExtension(sProfilePath)

        nStep = 3
        sBestStrategy = ""
        sProfileName = ""
        mdChangedBackTest = DateTestPeriod

        nStep = 4

        ' Eliminate empty path.
        For i As Int32 = colStrategiesToLoad.Count - 1 To 0 Step -1
          ' Dir returns an empty string when the file is missing. Walking backwards keeps RemoveAt
          ' from shifting unvisited entries: for [a, b, c] with b missing, i=2 keeps c, i=1
          ' removes b, and i=0 keeps a.
          Dim strFile As String = Dir(CStr(colStrategiesToLoad(i)), FileAttribute.Normal)
          If strFile.Length = 0 Then colStrategiesToLoad.RemoveAt(i)
        Next i

        nStep = 5
        ' The record array is passed unassigned and is enumerated below, so this call has to fill
        ' it.
        GetStrategiesInfo(astTypeStrategyRecord, True)

        ' Subscribers are notified of the strategies compile below only when this returns False.
        bCompileError = LoadVerifyCompileStrategies(sBestStrategy, colStrategiesToLoad, colStrategies)

        For Each oTypeStrategyRecord As TypeStrategyRecord In astTypeStrategyRecord
          ' A server strategy is added only when its record is flagged for the server and it is
          ' also enabled.
          If oTypeStrategyRecord.bRunOnServer = True Then
            If IsStrategyEnabled(oTypeStrategyRecord.sName) = True Then
              AddServerStrategy(oTypeStrategyRecord.sName)
            End If
          End If
        Next

        If bCompileError = False Then
          goIDE.NotifySubscribers(enuVBACompileProject.enuCompileStrategies)
        End If

        colStrategiesToLoad.Clear()

        nStep = 6
        ' The manager itself is initialised with an empty path and no database. Its UniqueID is
        ' therefore left unchanged and the per-strategy timeframe loading is skipped.
        InitStrategy(Me, "")

        mbLoadingStrategies = False

        nStep = 7
        ' sBestStrategy starts empty here, and this assignment happens only after the loading step
        ' has used it.
        BestStrategy = sBestStrategy

        nStep = 8

        If bValidateStrategySymbols Then
          For nLoop As Integer = 0 To colStrategies.Count - 1
            nStep = 9
            Dim oStrategy As CStrategyMain = colStrategies.GetByIndex(nLoop)
            nStep = 10
            sStrategy = DirectCast(colStrategies.GetKey(nLoop), String)

            ' Each strategy contributes every symbol its blocks use; the same symbol from several
            ' strategies is appended once per occurrence.
            Dim asSymbols() = oStrategy.GetBlockSymbols()

            nStep = 11
            For Each sBlockSymbol As String In asSymbols
              ' Len of Nothing is 0 in VB, so missing entries are skipped together with blank
              ' ones.
              If Len(sBlockSymbol) > 0 Then   'skip blank symbols or The Market Symbol/indexes
                ' This is a case-insensitive whole-entry test against the bar-delimited list, so
                ' "$index" is skipped as well as "$INDEX".
                If InStr("|$INDEX|$SECTOR|$GROUP|$SUBGROUP|", "|" & sBlockSymbol & "|", CompareMethod.Text) <= 0 Then    ' 2021-08-17 Now, special symbols like $INDEX, etc. are usually used/programmed in the strategies
                  nStep = 12
                  ' Grows matSymbols so that index mnNumSymbols exists, which makes the array one
                  ' longer than the running count.
                  ReDim Preserve matSymbols(mnNumSymbols)

                  Dim oTemptSymbol As tSymbol
                  oTemptSymbol.sSymbol = ""
                  oTemptSymbol.nSymbolType = -1
                  ' Inside this branch bValidateStrategySymbols is True, so this first lookup
                  ' always passes False as its sixth argument; the retry below passes True.
                  oSymbol2 = oSymbol.GetConfirmSymbol(sBlockSymbol, "", "", -1, oTemptSymbol, Not bValidateStrategySymbols, "CStrategyManager.LoadStrategies")
                  ' A symbol that is not found, or is found but not in the focus list, is reported
                  ' and stored as a placeholder with type -1.
                  If oSymbol2 Is Nothing OrElse Not oSymbol2.InFocusList Then
                    sStrategyListForBadSymbols &= TL("The strategy '%1' uses symbol '%2' which is not in your profile!\n", sStrategy, sBlockSymbol)
                    matSymbols(mnNumSymbols).sSymbol = sBlockSymbol
                    matSymbols(mnNumSymbols).sCountry = ""
                    matSymbols(mnNumSymbols).sExchange = ""
                    matSymbols(mnNumSymbols).nSymbolType = -1
                  Else
                    matSymbols(mnNumSymbols).sSymbol = oSymbol2.Symbol
                    matSymbols(mnNumSymbols).sCountry = oSymbol2.Country
                    matSymbols(mnNumSymbols).sExchange = oSymbol2.Exchange
                    matSymbols(mnNumSymbols).nSymbolType = oSymbol2.SymbolType
                  End If
                  ' The retry runs for every entry still typed -1. That is the placeholder case,
                  ' and also a found symbol whose own SymbolType is -1.
                  If bValidateStrategySymbols AndAlso matSymbols(mnNumSymbols).nSymbolType = -1 Then
                    oSymbol2 = oSymbol.GetConfirmSymbol(sBlockSymbol, "", "", -1, oTemptSymbol, True, "CStrategyManager.LoadStrategies")
                    If oSymbol2 Is Nothing Then ' Boundary case: symbol present in the strategy but not in profile; and also not in the DB
                      ' The slot stays allocated but the count is not advanced, so the next symbol
                      ' overwrites it; the message for this symbol was already appended.
                      Continue For
                    Else ' all good
                      matSymbols(mnNumSymbols).sCountry = oSymbol2.Country
                      matSymbols(mnNumSymbols).sExchange = oSymbol2.Exchange
                      matSymbols(mnNumSymbols).nSymbolType = oSymbol2.SymbolType
                    End If
                  End If
                  mnNumSymbols += 1
                End If
              End If
            Next

            nStep = 13

          Next
          nStep = 14
          ' The advice text is appended once, and only when at least one bad symbol was reported.
          If Len(sStrategyListForBadSymbols) > 0 Then
            sStrategyListForBadSymbols &= TL("Unless your data feed is OmniData EOD, you must add this symbol to your profile. \nMake also sure this (index) symbol is supported by your data vendor. \nIf you use a different index symbol, you will need to modify the symbol inside the strategy.")
          End If
        End If

        If goGlobals IsNot Nothing Then
          If goGlobals.OmniDataFeedSelected Then
            ' With the OmniData feed selected the caller gets an empty result even though
            ' matSymbols still holds the placeholders.
            LoadStrategies = String.Empty
          Else
            LoadStrategies = sStrategyListForBadSymbols
          End If
        Else
          LoadStrategies = sStrategyListForBadSymbols
        End If
      Catch ex As Exception
        ' The inner catch only logs with the step reached and rethrows; the outer filter decides
        ' whether the exception is swallowed.
        Log("LoadStrategies failure. Step=" & nStep & vbNewLine &
            vbTab & "Strategy=" & sStrategy & ", BestStrategy Saved=" & sBestStrategy & ", BestStrategy Current=" & BestStrategy & "Error: " & ex.Message)
        Throw ex
      End Try

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
      ' Runs only when FilterNativeException accepts the exception; the function then returns
      ' Nothing.
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
    End Try

  End Function

  Public Sub CleanupOmniLanguage()
    Const sPROC As String = "CleanupOmniLanguage"
    Dim sError As String = ""
    Try
      ' Clean all scripts not needed
      goProcess.ProcessMajor = TL("Strategies - cleaning up VBA files...")
      ' As strategies and system are sharing the same VBA, we will need to create a list with the activated strategies and use the "except" compiler.
      Dim listTypeStrategyRecord As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
      ' The set ignores case, so "Trend" and "TREND" from the cache count as one name to keep.
      For Each oStrategyCachedInfo In mcolStrategyInfoCache.Values
        If listTypeStrategyRecord.Contains(oStrategyCachedInfo.StrategyRecord.sName) = False Then
          listTypeStrategyRecord.Add(oStrategyCachedInfo.StrategyRecord.sName)
        End If
      Next
      ' Every user-defined script file whose name is not in the set is handed to the IDE for
      ' removal.
      goIDE.CleanupScriptFilesExcept(enuVBACompileProject.enuCompileUserDefined, String.Empty, listTypeStrategyRecord)
      goProcess.ProcessMajor = TL("Strategies - VBA cleanup completed.")
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
    End Try
  End Sub

  ''' <summary>
  ''' Returns True on success; on a filtered native exception it logs and returns False.
  ''' </summary>
  Public Function CleanStrategyScripts(ByVal sStrategy As String) As Boolean
    Const sPROC As String = "CleanStrategyScripts"
    Dim sError As String = ""
    Try
      goIDE.DeleteProjectScripts(enuVBACompileProject.enuCompileStrategies, sStrategy, Nothing)
      Return True
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
    End Try
  End Function

  Public Sub InitStrategy(ByVal oStrategy As CStrategyBlockBase, ByVal sStrategyPath As String)
    Const sPROC As String = "InitStrategy"
    Dim sError As String = ""

    Try
      ' Without a database handle the overload below derives the strategy id from the path alone.
      InitStrategy(oStrategy, sStrategyPath, Nothing, Nothing)

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
    End Try

  End Sub

  ''' <summary>
  ''' Loads settings for a strategy or for the manager, then pushes the profile's periods and, for a
  ''' real strategy path, its enabled timeframes. Example: path "C:\S\Trend.ots" with oDB Nothing
  ''' sets UniqueID "Trend" and reads section "TimeFrameEnabled_Trend".
  ''' </summary>
  Public Sub InitStrategy(ByVal oStrategy As CStrategyBlockBase, ByVal sStrategyPath As String, ByVal oDB As dao.Database, ByVal oADOConn As OleDbConnection)

    Const sPROC As String = "InitStrategy(2)"
    Dim sError As String = ""

    Try

      Dim anPeriods() As enuPeriodicity
      Dim anCompression() As Short

      Dim sBlockDBName As String
      ' An open database's Name is preferred over the path; if both are empty, UniqueID is left as
      ' it was.
      If oDB Is Nothing Then
        sBlockDBName = sStrategyPath
      Else
        sBlockDBName = oDB.Name
      End If

      If sBlockDBName.Length > 0 Then
        oStrategy.UniqueID = Path.GetFileNameWithoutExtension(sBlockDBName)
      End If

      oStrategy.LoadSettings(sStrategyPath, msProfilePath, UserAppPath & "\Results\" & msProfileName & ".otr", "", oDB, oADOConn)
      CVotingEngineLib.ForceGCShared()
      ' With no profile periods both arrays stay Nothing and SetTimeFrames receives a count of 0.
      If mcolPeriods.Count > 0 Then
        ReDim anPeriods(mcolPeriods.Count - 1)
        ReDim anCompression(mcolPeriods.Count - 1)
        Dim nPeriod As Int32 = 0
        For Each Period As CPeriod In mcolPeriods.Values
          anPeriods(nPeriod) = Period.Periodicity
          anCompression(nPeriod) = Period.Compression
          nPeriod += 1
          ' Clearing the loop variable has no effect on mcolPeriods.
          Period = Nothing
        Next
      End If

      oStrategy.SetTimeFrames(mcolPeriods.Count, anPeriods, anCompression)

      'Load timeframes enabled for the strategy
      If sStrategyPath <> "" Then
        Dim bAll As Boolean
        Dim anEnabledTimeFrameP() As enuPeriodicity
        Dim anEnabledTimeFrameC() As Short
        Dim nCount As Int32

        ' UniqueID, not the path, picks the ini section, so it has to be set before this call.
        nCount = LoadStrategyTimeFrames(oStrategy.UniqueID, bAll, anEnabledTimeFrameP, anEnabledTimeFrameC)
        EnableStrategyTimeframes(oStrategy, bAll, nCount, anEnabledTimeFrameP, anEnabledTimeFrameC)
      End If

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
    End Try

  End Sub

  ''' <summary>
  ''' Sizes both output arrays to the number of profile periods, so each period can add at most one
  ''' entry. Only the first returned-count entries are meaningful. With no periods the arrays stay
  ''' as the caller passed them and the count is 0.
  ''' </summary>
  Public Function LoadStrategyTimeFrames(ByVal sStrategy As String, ByRef bAll As Boolean, ByRef anPeriodicity() As enuPeriodicity, ByRef anCompression() As Short) As Integer
    Dim nCount As Integer
    Const sPROC As String = "CStrategyManager.LoadStrategyTimeFrames"
    Dim sError As String = ""
    Try
      If mcolPeriods.Count > 0 Then
        Dim ctAvailable As New CPeriod

        ReDim anPeriodicity(mcolPeriods.Count - 1)
        ReDim anCompression(mcolPeriods.Count - 1)

      End If

      nCount = GetAllTimeFrames(sStrategy, bAll, anPeriodicity, anCompression)

      Return nCount

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
    End Try

  End Function

  ''' <summary>
  ''' bALL defaults to True when the profile has no "ALL" key; each period defaults to enabled only
  ''' when it is Daily. Example: Daily and Weekly with no keys gives bALL True and one entry, Daily.
  ''' bALL never changes which entries are written.
  ''' </summary>
  Private Function GetAllTimeFrames(ByVal sStrategy As String, ByRef bALL As Boolean, ByRef anPeriodicity() As enuPeriodicity, ByRef anCompression() As Short) As Integer
    Dim nCount As Integer
    Dim ctPeriod As CPeriod
    Dim bIsDefault As Boolean

    bALL = GetTimeFrameEnabled(sStrategy, "ALL", True)
    For Each ctPeriod In mcolPeriods.Values
      Dim ctProfile As CPeriod = ctPeriod
      bIsDefault = (ctPeriod.Periodicity = enuPeriodicity.enuPeriodDaily)
      If GetTimeFrameEnabled(sStrategy, ctPeriod.Description, bIsDefault) Then
        ' Enabled periods are packed at the front in mcolPeriods order, which is why the count
        ' also serves as the next free index.
        anPeriodicity(nCount) = ctProfile.Periodicity
        anCompression(nCount) = ctProfile.Compression
        nCount += 1
      End If
      ctProfile = Nothing
    Next
    Return nCount
  End Function

  ''' <summary>
  ''' Syncs the profile ini with the strategy's AllTimeframes and enabled-timeframe list, writing
  ''' only values that differ. Missing keys count as False here, while GetAllTimeFrames reads ALL
  ''' and Daily with a default of True, so an absent key is written only when the new value is True.
  ''' </summary>
  Public Sub SaveStrategyTimeFrames(ByVal oStrategy As CStrategyMain)
    Const sPROC As String = "CStrategyManager.SaveStrategyTimeFrames"
    Dim sError As String = ""
    Dim ctNew As CPeriod
    Dim ctEnabled As CPeriod
    Dim bFound As Boolean
    Dim nTemp As Int32
    Dim sStrategy As String
    Dim sStrategyPath As String
    Dim ctStrategyIni As CIni
    Dim bTemp As Boolean

    Try
      sStrategy = oStrategy.UniqueID

      sStrategyPath = UserAppPath & "\Strategies\" & sStrategy & ".ots"
      ' The .ots ini is opened only outside loading, and every later use is guarded by the same
      ' flag, so it is never touched while loading.
      If mbLoadingStrategies = False Then
        ctStrategyIni = New CIni(sStrategyPath, "INI", "")
      End If

      bTemp = GetTimeFrameEnabled(sStrategy, "ALL", False)
      If oStrategy.AllTimeframes <> bTemp Then
        SetTimeFrameEnabledProfile(sStrategy, "ALL", oStrategy.AllTimeframes)
        If mbLoadingStrategies = False Then
          SetTimeFrameEnabledStrategy(ctStrategyIni, sStrategy, "ALL", oStrategy.AllTimeframes)
        End If
      End If

      For Each ctNew In mcolPeriods.Values
        bFound = False
        For nTemp = 0 To oStrategy.NumEnabledTimeframes - 1
          ctEnabled = oStrategy.GetEnabledTimeframe(nTemp)
          ' A profile period matches an enabled timeframe only when both periodicity and
          ' compression are equal.
          If ctNew.Periodicity = ctEnabled.Periodicity And ctNew.Compression = ctEnabled.Compression Then
            bTemp = GetTimeFrameEnabled(sStrategy, ctNew.Description, False)
            If bTemp = False Then
              SetTimeFrameEnabledProfile(sStrategy, ctNew.Description, True)
              If mbLoadingStrategies = False Then
                SetTimeFrameEnabledStrategy(ctStrategyIni, sStrategy, ctNew.Description, True)
              End If
            End If
            bFound = True
            Exit For
          End If
        Next nTemp

        ' A profile period missing from the strategy's enabled list is switched off, but only if
        ' it was stored as on.
        If bFound = False Then
          bTemp = GetTimeFrameEnabled(sStrategy, ctNew.Description, False)
          If bTemp Then
            SetTimeFrameEnabledProfile(sStrategy, ctNew.Description, False)
            If mbLoadingStrategies = False Then
              SetTimeFrameEnabledStrategy(ctStrategyIni, sStrategy, ctNew.Description, False)
            End If
          End If
        End If
      Next

      If mbLoadingStrategies = False Then
        ' A filtered exception thrown before this point skips the Dispose.
        ctStrategyIni.Dispose()
        ctStrategyIni = Nothing
      End If

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
    End Try

  End Sub

  Public Sub SetTimeFrameEnabledProfile(ByVal sStrategy As String, ByVal sDescription As String, ByVal bEnable As Boolean)
    Const sPROC As String = "CStrategyManager.SetTimeFrameEnabledProfile"
    Dim sError As String = ""

    Try
      ' The section is per strategy and the key is the period description or "ALL", matching what
      ' GetTimeFrameEnabled reads.
      goProfileIni.SaveData("TimeFrameEnabled_" & sStrategy, sDescription, bEnable)
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
    End Try
  End Sub

  Public Sub SetTimeFrameEnabledStrategy(ByVal oIni As CIni, ByVal sStrategy As String, ByVal sDescription As String, ByVal bEnable As Boolean)
    Const sPROC As String = "CStrategyManager.SetTimeFrameEnabledStrategy"
    Dim sError As String = ""

    Try
      ' Uses the ini object the caller opened on the strategy's .ots file; the caller disposes it.
      oIni.SaveData("TimeFrameEnabled_" & sStrategy, sDescription, bEnable)
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
    End Try
  End Sub

  Private Function IsExistTimeFrameItem(ByVal sStrategy As String, ByVal sItem As String) As Boolean
    'Verifies that a timeframe exists in the .ots

    Dim sStrategyPath As String = UserAppPath & "\Strategies\" & sStrategy & ".ots"
    ' Opens its own ini on the .ots and disposes it before returning.
    Dim ctStrategyIni As CIni = New CIni(sStrategyPath, "INI", "")

    Dim bExist As Boolean = ctStrategyIni.IsExistData("TimeFrameEnabled_" & sStrategy, sItem)
    ctStrategyIni.Dispose()
    Return bExist
  End Function

  Private Function IsExistTimeFrameSectionStrategy(ByVal oIni As CIni, ByVal sStrategy As String) As Boolean
    Return oIni.IsExistSection("TimeFrameEnabled_" & sStrategy)
  End Function

  Private Function IsExistTimeFrameSectionProfile(ByVal sStrategy As String) As Boolean
    Return goProfileIni.IsExistSection("TimeFrameEnabled_" & sStrategy)
  End Function

  Public Function GetTimeFrameEnabled(ByVal sStrategy As String, ByVal sDescription As String, ByVal bDefault As Boolean) As Boolean
    Const sPROC As String = "CStrategyManager.GetTimeFrameEnabled"
    Dim sError As String = ""
    Try
      ' Reads from the profile ini only, never the .ots. On a filtered native exception the
      ' function returns False whatever bDefault was.
      Return goProfileIni.LoadData("TimeFrameEnabled_" & sStrategy, sDescription, bDefault)
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
    End Try
  End Function

  ''' <summary>
  ''' Returns "ALL" whenever the ALL flag is set, even if no period is enabled. Otherwise it joins
  ''' the short names of the enabled periods, or returns "NONE" if there are none.
  ''' </summary>
  Public Function GetTimeFrameDescription(ByVal sStrategy As String) As String
    Const sPROC As String = "CStrategyManager.GetTimeFrameDescription"
    Dim sError As String = ""
    Dim anPeriodicity() As enuPeriodicity
    Dim anCompression() As Short
    Dim nCount As Int32
    Dim bAll As Boolean

    Try
      Dim sDescription As String = Nothing

      nCount = LoadStrategyTimeFrames(sStrategy, bAll, anPeriodicity, anCompression)

      If bAll = True Then
        sDescription = "ALL"
      ElseIf nCount > 0 Then
        Dim ctPeriod As CPeriod
        For nTemp As Int32 = 0 To nCount - 1
          ctPeriod = CProfile.GetPeriod(anPeriodicity(nTemp), anCompression(nTemp))
          ' A separator is added only from the second entry, so Daily then Weekly gives "<Daily>,
          ' <Weekly>".
          sDescription = CStr(IIf(nTemp > 0, sDescription & ", ", "")) & ctPeriod.XShortDescriptionTL
        Next
      Else
        sDescription = "NONE"
      End If

      Return sDescription

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
    End Try

  End Function

End Class
