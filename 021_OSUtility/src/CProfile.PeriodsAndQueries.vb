' Loads the profile's period settings from the PeriodSettings table into goVote, writes them back,
' and finds the smallest analyzed periodicity and compression that the base data must cover. It
' also removes a profile's files and stale FocusList tables, and builds parameterized DAO update
' queries against FocusList tables. LoadPeriods reads the rows, or builds three defaults and saves
' them with SavePeriods when the table is empty, then calls DetermineMinimumPC and
' ValidateNumberOfBarsLoaded. Each query getter first looks for a stored QueryDef under a name
' built from lab mode, strategy, periodicity, compression and DSS, and composes "PARAMETERS ...;
' UPDATE ..." SQL only when none is found. When the FilterNativeException filter accepts an
' exception, it is logged and swallowed, so a function then returns its default value.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports EldeLin

Partial Public Class CProfile
	Implements System.IDisposable
  Implements EldeLin.IWorld

#Region " DIM's "
#End Region

#Region " METHODS "

  'LoadPeriods
  '---------------------------------------------------------------------------------------
  ' Procedure : LoadPeriods
  ' DateTime  : 5/18/2006 10:43
  ' Purpose   : Used to load all periods from the database.
  '---------------------------------------------------------------------------------------
  '
  Public Sub LoadPeriods(ByVal bSuppressWarnings As Boolean)

    Const sPROC As String = "LoadPeriods"
    Dim sNSTACK As String = ""

    Try

      Dim oPeriod As CPeriod
      Dim sSQL As String
      Dim oRS As DAO.Recordset
      Dim nCtr As Integer
      Dim nNumBarsSupported As Integer

      ' Clears goVote first so that a reload replaces the period list instead of appending to it.
      goVote.ClearPeriods()

      ' Resets the daily bar limit to the default; it is recomputed once the rows have been read.
      goGlobals.LimitBarsDaily = LIMITBARSDAILYDEFAULT

      ' Within one periodicity, the row covering the longest span comes first, e.g. 200 bars x
      ' compression 1 = 200 sorts ahead of 30 bars x compression 4 = 120.
      sSQL = "SELECT * FROM PeriodSettings ORDER BY Periodicity ASC, Bars*Compression DESC"

      oRS = goGlobals.gdbProfile.OpenRecordset(sSQL, DAO.RecordsetTypeEnum.dbOpenDynaset)

      With oRS

        ' An empty table jumps to ReadingDefaults, which creates three default periods and saves
        ' them.
        If Not .EOF Then GoTo GotSomething

        GoTo ReadingDefaults

GotSomething:

        While Not .EOF

          ' A null Parameters column becomes an empty string through ScreenForNull.
          oPeriod = New CPeriod(CInt(.Fields("Periodicity").Value), CShort(.Fields("Compression").Value), _
                                CInt(.Fields("BasePeriodicity").Value), CShort(.Fields("BaseCompression").Value), _
                                ScreenForNull(.Fields("Parameters").Value, ""))

          With oPeriod
            ' Only a stored 1 means the period is analyzed; any other value gives False.
            .Analyze = (CInt(oRS.Fields("Use").Value) = 1)
            .MinRecs = CInt(oRS.Fields("Bars").Value)
            ' A null LastBars column falls back to 60 bars.
            .LastBars = CInt(IIf(IsDBNull(oRS.Fields("lastbars").Value), 60, oRS.Fields("LastBars").Value))

            ' Zero or negative Bars values become 50 before the cap below is applied.
            If .MinRecs <= 0 Then .MinRecs = 50

            'Validate that we aren't trying to load too much data as MSH and other parts of the OS can't handle it at this time
            nNumBarsSupported = goTradePeriodMgr.MaxTBOSize(.BasePeriodicity, .BaseCompression) - 100

            ' Caps the bar count at the trade-period manager's maximum for the base P/C minus 100,
            ' e.g. a maximum of 5000 clips a MinRecs of 6000 to 4900.
            If .MinRecs > nNumBarsSupported Then
              .MinRecs = nNumBarsSupported
            End If

          End With

          goVote.AddPeriod(oPeriod)

          oRS.MoveNext()

        End While

        ' In EOD mode the daily limit is derived from the loaded periods; in any other mode it is
        ' fixed at 1.
        If ProfileMode = enuProfileMode.enuEOD Then
          goGlobals.LimitBarsDaily = CalculateLimitBarDaily()
        Else
          goGlobals.LimitBarsDaily = 1
        End If

        .Close()
        oRS = Nothing

        ' Must run after every period has been added, since it scans goVote and writes the results
        ' into mnMinPeriodicity and mnMinCompression by reference.
        DetermineMinimumPC(mnMinPeriodicity, mnMinCompression)
        ValidateNumberOfBarsLoaded(bSuppressWarnings)

        ' Profile names are compared case-insensitively, and the lab and game profiles keep their
        ' change stamps. ChangedBackTest is read from the profile ini, with a fixed fallback date.
        If UCase(msProfileName) <> UCase(LABPROFNAME) And UCase(msProfileName) <> UCase(GAME_PROFILE_NAME) Then
          ChangedData = Now
          ChangedBackTest = goProfileIni.LoadData(INI_SECT_TASK_LIST, INI_ITEM_DATE_TEST_PERIOD, #1/1/1998#)
          ChangedSignals = Now
        End If

        ' Returns here so that the default-building block below runs only for an empty table.
        Return

        ' no rows reload defaults

ReadingDefaults:

        ' Builds three defaults: daily/1 analyzed, weekly/1 not analyzed, and weekly with
        ' compression 4 not analyzed.
        For nCtr = 1 To 3

          oPeriod = New CPeriod

          If nCtr = 1 Then 'Daily (Base Values)
            oPeriod.Initialize(enuPeriodicity.enuPeriodDaily, 1, enuPeriodicity.enuPeriodDaily, 1, "")
            oPeriod.MinRecs = LIMITBARSDAILYDEFAULT
            goGlobals.LimitBarsDaily = LIMITBARSDAILYDEFAULT
            oPeriod.Analyze = True
          ElseIf nCtr = 2 Then 'W
            oPeriod.Initialize(enuPeriodicity.enuPeriodWeekly, 1, enuPeriodicity.enuPeriodWeekly, 1, "")
            oPeriod.MinRecs = 100
            oPeriod.Analyze = False
          Else 'M
            oPeriod.Initialize(enuPeriodicity.enuPeriodWeekly, 4, enuPeriodicity.enuPeriodWeekly, 4, "")
            oPeriod.MinRecs = 25
            oPeriod.Analyze = False
          End If

          goVote.AddPeriod(oPeriod)

        Next

        ' The recordset was opened even though it returned no rows, so it is closed on this path
        ' too.
        .Close()
        oRS = Nothing

        DetermineMinimumPC(mnMinPeriodicity, mnMinCompression)
        ' Persists the defaults so that the next load finds rows. Unlike the row path, all three
        ' change stamps are set to now here, for every profile.
        SavePeriods()
        ValidateNumberOfBarsLoaded(bSuppressWarnings)
        ChangedData = Date.Now()
        ChangedBackTest = Date.Now()
        ChangedSignals = Date.Now()

      End With

    Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNSTACK)

      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf _
               & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNSTACK, False)

    End Try

  End Sub

  'SavePeriods
  '---------------------------------------------------------------------------------------
  ' Procedure : SavePeriods
  ' DateTime  : 2/13/2007
  ' Purpose   : Saves common periods into the periodsettings table
  '---------------------------------------------------------------------------------------
  '
  Private Sub SavePeriods()

    Dim oPeriod As CPeriod
    Dim oRS As DAO.Recordset
    Dim nCntr As Integer

    ' Deletes every existing row first so the table mirrors goVote exactly. There is no Try block
    ' here, so any error propagates to the caller.
    goGlobals.gdbProfile.Execute("DELETE * FROM PeriodSettings")

    oRS = goGlobals.gdbProfile.OpenRecordset(PERIODSETTINGS_TABLE, DAO.RecordsetTypeEnum.dbOpenDynaset)

    With oRS

      ' goVote is indexed from zero, up to NumPeriods - 1.
      For nCntr = 0 To goVote.NumPeriods - 1

        oPeriod = goVote(nCntr)

        .AddNew()
        .Fields("Periodicity").Value = oPeriod.Periodicity
        .Fields("Compression").Value = oPeriod.Compression
        .Fields("BasePeriodicity").Value = oPeriod.BasePeriodicity
        .Fields("BaseCompression").Value = oPeriod.BaseCompression
        ' These five columns are written as zero for every row, whatever the period holds.
        .Fields("AdvisorThresholdPct").Value = 0 'For the moment we are suppressing the display of the advisor! Temp fix.
        .Fields("votingTolerance").Value = 0 'Changed to no longer use voting tolerance. If changed to use tolerance, need to write period tolerance. We are setting to 0 to suppress the temp fix that sets threshold at 0%
        .Fields("enableGoodSys").Value = 0 'Changed to no longer use Good Signal System. If changing, need to write settings.
        .Fields("maxGoodSys").Value = 0 'Changed to no longer use goodsys. If changed to use goodsys, need to write settings
        .Fields("MinSigForGoodSys").Value = 0 'Changed to no longer use goodsys. If changed to use goodsys, need to write settings.
        ' Analyze is stored as 1 or 0, matching the "= 1" test used by LoadPeriods.
        .Fields("Use").Value = CInt(IIf(oPeriod.Analyze, 1, 0))
        .Fields("Bars").Value = oPeriod.MinRecs
        .Fields("LastBars").Value = oPeriod.LastBars
        .Fields("Description").Value = oPeriod.Description
        ' A Parameters value of Nothing is stored as an empty string, which LoadPeriods reads back
        ' unchanged.
        .Fields("Parameters").Value = TIIf(oPeriod.Parameters Is Nothing, String.Empty, oPeriod.Parameters)


        ' Commits each new row before the next AddNew.
        .Update(DAO.UpdateTypeEnum.dbUpdateRegular, False)

      Next

    End With

  End Sub


  'DetermineMinimumPC
  '---------------------------------------------------------------------------------------
  ' Procedure : DetermineMinimumPC
  ' Purpose   : Determines the mimimums values for P/C that need to be included in the base
  '             TBO.
  '---------------------------------------------------------------------------------------
  '
  Public Sub DetermineMinimumPC(ByRef nMinPeriodicity As enuPeriodicity, ByRef nMinCompression As Short)

    Const sPROC = "DetermineMinimumPC"
    Dim sNSTACK As String = ""

    Try

      Dim oPeriod As CPeriod
      Dim nCntr As Integer
      Dim nPeriodicity As enuPeriodicity
      Dim nCompression As Short

      ' Starting values that any analyzed period replaces; if no period is analyzed, both outputs
      ' stay at 99 and 999.
      nMinPeriodicity = 99
      nMinCompression = 999

      For nCntr = 0 To goVote.NumPeriods - 1

        oPeriod = goVote(nCntr)

        ' Only analyzed periods count, so disabling a period can raise the minimum.
        If oPeriod.Analyze Then      'to match whether to include in FocusList
          ' Time-based periods use their own P/C; other periods use their base P/C, and a base
          ' periodicity of 0 is treated as 1/1.
          If oPeriod.TimeBased Then
            nPeriodicity = oPeriod.Periodicity
            nCompression = oPeriod.Compression
          Else
            nPeriodicity = oPeriod.BasePeriodicity
            nCompression = oPeriod.BaseCompression
            If nPeriodicity = 0 Then
              nPeriodicity = 1
              nCompression = 1
            End If
          End If
          ' A lower periodicity always wins; on equal periodicity the smaller or equal compression
          ' wins. E.g. (2,5) then (2,1) gives (2,1), and a later (3,1) is ignored.
          If nPeriodicity < nMinPeriodicity Or (nPeriodicity = nMinPeriodicity And nCompression <= nMinCompression) Then
            nMinPeriodicity = nPeriodicity
            nMinCompression = nCompression
          End If
        End If

      Next

    Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNSTACK)

      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf _
               & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNSTACK, False)

    End Try

  End Sub


  '---------------------------------------------------------------------------------------
  'Shared Subs
  '---------------------------------------------------------------------------------------
  'DeleteProfile
  '---------------------------------------------------------------------------------------
  ' Procedure : DeleteProfile
  ' DateTime  : 9/23/2005 17:23
  ' Purpose   : Removes a profile from the OST system.
  '---------------------------------------------------------------------------------------
  '
  Public Shared Sub DeleteProfile(ByVal sProfileName As String)

    Const sPROC As String = "DeleteProfile"
    Dim sNSTACK As String = ""

    Try

      'Make sure we aren't deleting a profile that is in use.

      If Not goProfile Is Nothing Then
        ' Names are compared case-insensitively; asking to delete the currently loaded profile
        ' returns silently without deleting anything.
        If goProfile.Name.ToLower = sProfileName.ToLower Then Exit Sub
      End If


      'Delete the profile database from the profiles directory
      If System.IO.File.Exists(AppPath() & "\PROFILES\" & sProfileName & ".otp") Then
        ' The name is removed from gcolProfiles only when the .otp file existed and was deleted.
        System.IO.File.Delete(AppPath() & "\PROFILES\" & sProfileName & ".otp")
        goGlobals.gcolProfiles.Remove(sProfileName)
      End If

      'Delete the profile database from the results directory
      If System.IO.File.Exists(AppPath() & "\RESULTS\" & sProfileName & ".otr") Then
        ' The results file is removed independently of the profile file.
        System.IO.File.Delete(AppPath() & "\RESULTS\" & sProfileName & ".otr")
      End If

    Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNSTACK)

      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf _
               & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNSTACK, False)

    End Try

  End Sub

  '---------------------------------------------------------------------------------------
  ' Procedure : DeleteFocusListTables
  ' Purpose   : Deletes the FocusList tables of strategies that are no longer in use
  '---------------------------------------------------------------------------------------
  Public Sub DeleteFocusListTables()

    Const sPROC As String = "DeleteFocusListTables"
    Dim sNSTACK As String = ""

    Try

      ' delete outdated FocusList tables
      Dim sTestName As String

      ' Table names are copied into an array first because deleting a TableDef inside a loop over
      ' the collection would shift the indexes.
      Dim sStategies(goGlobals.gdbProfile.TableDefs.Count - 1) As String
      Dim nLoop As Integer

      For nLoop = 0 To goGlobals.gdbProfile.TableDefs.Count - 1
        sStategies(nLoop) = goGlobals.gdbProfile.TableDefs(nLoop).Name
      Next
      For nLoop = 0 To UBound(sStategies)
        ' Matches the "FocusList_" prefix case-insensitively; other tables are never touched.
        If StrComp(VB.Left(sStategies(nLoop), Len("FocusList_")), "FocusList_", CompareMethod.Text) = 0 Then
          ' Strips the prefix, then the two trims drop the last two underscore segments, e.g.
          ' "FocusList_Trend_1_5" becomes "Trend_1_5", then "Trend_1", then "Trend".
          sTestName = VB.Mid(sStategies(nLoop), Len("FocusList_") + 1)
          If sTestName.LastIndexOf("_") >= 0 Then
            sTestName = VB.Left(sTestName, sTestName.LastIndexOf("_"))
            sTestName = VB.Left(sTestName, sTestName.LastIndexOf("_"))
            ' The all-strategies table is always kept; any other table is deleted unless the
            ' Strategies section of the profile ini marks its strategy True (the default is
            ' False).
            If StrComp(sTestName, ALLSTRATEGIES, CompareMethod.Text) <> 0 Then
              If Not goProfileIni.LoadData("Strategies", sTestName, False) Then
                goGlobals.gdbProfile.TableDefs.Delete(sStategies(nLoop))
              End If
            End If
          Else
            ' A FocusList_ table with no further underscore after the prefix is deleted
            ' unconditionally.
            goGlobals.gdbProfile.TableDefs.Delete(sStategies(nLoop))
          End If
        End If
      Next

    Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNSTACK)

      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf _
               & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNSTACK, False)

    End Try

  End Sub


  '---------------------------------------------------------------------------------------
  ' Procedure : Get_MasterStrategyQuery()
  ' Date      : 2/18/03
  ' Purpose   : Returns a query that performs the basic update in support of a master
  '             strategy query register functionality.
  '---------------------------------------------------------------------------------------
  '
  <CLSCompliant(False)> _
  Public Function Get_MasterStrategyQuery(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, _
                                 ByVal oSignals As INSVotingSignals, ByVal bDSS As Boolean) As DAO.QueryDef

    Const sPROC As String = "Get_SignalStatQuery"
    Dim sNSTACK As String = ""

    Try

      Dim sSQL As String
      Dim sInsUpdateSQL As String
      Dim sTableName As String
      Dim sCriteriaName As String
      Dim sCriteria As String
      Dim nCntr As Integer
      Dim sFocusListTable As String
      Dim sName As String

      ' The "LAB" prefix keeps lab-mode and normal queries apart; the name depends on nothing
      ' else.
      sName = CStr(IIf(goGlobals.LabModeBegin, "LAB", "")) & "MasterStrategySignals"

      ' An existing stored query with this name is returned as is, without rebuilding its SQL.
      For nCntr = 0 To goGlobals.gdbProfile.QueryDefs.Count - 1
        If goGlobals.gdbProfile.QueryDefs(nCntr).Name = sName Then
          Get_MasterStrategyQuery = goGlobals.gdbProfile.QueryDefs(sName)
          Exit Function
        End If
      Next nCntr

      sCriteriaName = "[par"
      sInsUpdateSQL = "PARAMETERS "
      sFocusListTable = "FocusList"

      ' Every child signal gets a LONG parameter [par<UniqueId>], but only signals that have a
      ' matching column in FocusList get a SET clause.
      For nCntr = 0 To oSignals.NumChildSignals - 1

        ' The CType cast requires oSignals to be a CVotingSignalsBase.
        sCriteria = sCriteriaName & CType(oSignals, CVotingSignalsBase).ChildSignals(nCntr).UniqueId & "]"
        sInsUpdateSQL = sInsUpdateSQL & sCriteria & " LONG, "
        If DAOFieldExists(goGlobals.gdbProfile.TableDefs(sFocusListTable), CType(oSignals, CVotingSignalsBase).ChildSignals(nCntr).UniqueId) Then
          sSQL = sSQL & "[" & CType(oSignals, CVotingSignalsBase).ChildSignals(nCntr).UniqueId & "]=" & sCriteria & ", "
        End If
      Next nCntr

      ' Removes the trailing separator left by the loop.
      If Right(sInsUpdateSQL, 2) = ", " Then sInsUpdateSQL = Left(sInsUpdateSQL, Len(sInsUpdateSQL) - 2)

      ' For children A and B where only column A exists, this gives "PARAMETERS [parA] LONG,
      ' [parB] LONG; UPDATE [FocusList] SET [A]=[parA], " before the WHERE clause is added.
      sTableName = sInsUpdateSQL & "; UPDATE [" & sFocusListTable & "] SET " & sSQL

      ' The trailing comma exists only if at least one SET clause was added; otherwise no query is
      ' stored and Nothing is returned.
      If Right(sTableName, 2) = ", " Then
        sTableName = Left(sTableName, Len(sTableName) - 2) & " WHERE Symbol = " & "[parSymbol] AND Country=[parCountry] AND ExchangeName=[parExchange] and Type=[parSymbolType]"
        Get_MasterStrategyQuery = goGlobals.gdbProfile.CreateQueryDef(sName, sTableName)
      Else
        Get_MasterStrategyQuery = Nothing
      End If

    Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNSTACK)

      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf _
               & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNSTACK, False)

    End Try

  End Function

  '---------------------------------------------------------------------------------------
  ' Procedure : Get_SignalStatQuery()
  ' Date      : 2/18/03
  ' Purpose   : Returns a query that performs the basic inserts/updates necessary to
  '             support the signal statistics.
  '---------------------------------------------------------------------------------------
  '
  <CLSCompliant(False)> _
  Public Function Get_SignalStatQuery(ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, _
  ByVal nCompression As Short, ByVal bDSS As Boolean) As DAO.QueryDef

    Const sPROC As String = "Get_SignalStatQuery"
    Dim sNSTACK As String = ""

    Try

      Dim bNeedDefaultParameters As Boolean
      Dim sTableName As String
      Dim nCntr As Integer
      Dim sFocusListTable As String
      Dim sName As String

      ' A strategy gives the suffix "_<strategy>_<periodicity>_<compression>", e.g. "Trend", 1 and
      ' 5 give query "SignalStats_Trend_1_5" on table "FocusList_Trend_1_5". With DSS, both the
      ' table and the query name gain "-DSS".
      If Len(sStrategy) > 0 Then
        sStrategy = "_" & sStrategy & "_" & nPeriodicity & "_" & nCompression
        sName = CStr(IIf(goGlobals.LabModeBegin, "LAB", "")) & "SignalStats" & sStrategy
        If bDSS Then sStrategy = sStrategy & "-DSS"
      Else
        sName = CStr(IIf(goGlobals.LabModeBegin, "LAB", "")) & "SignalStats"
        ' Without a strategy the query targets plain FocusList and asks GetUpdateStatsSQL for
        ' default parameters.
        bNeedDefaultParameters = True
      End If

      If bDSS Then sName = sName & "-DSS"

      ' Refresh makes queries created through other references visible before the name scan.
      goGlobals.gdbProfile.QueryDefs.Refresh()
      For nCntr = 0 To goGlobals.gdbProfile.QueryDefs.Count - 1
        If goGlobals.gdbProfile.QueryDefs(nCntr).Name = sName Then
          Get_SignalStatQuery = goGlobals.gdbProfile.QueryDefs(sName)
          Exit Function
        End If
      Next nCntr

      sFocusListTable = "FocusList" & sStrategy
      sTableName = "UPDATE [" & sFocusListTable & "] SET "
      ' GetUpdateStatsSQL supplies the comma-separated SET list, and the default PARAMETERS
      ' declaration is then placed in front of the UPDATE.
      sTableName = sTableName & GetUpdateStatsSQL(nPeriodicity, nCompression, "", False, True, bNeedDefaultParameters, bDSS)
      sTableName = CreateDefaultParameters(bDSS) & sTableName
      ' Retargets both bracketed and bare "FocusList." column references to the strategy table,
      ' case-insensitively; without a strategy the name maps onto itself.
      sTableName = Replace(sTableName, "[FocusList].", "[" & sFocusListTable & "].", 1, -1, CompareMethod.Text)
      sTableName = Replace(sTableName, "FocusList.", "[" & sFocusListTable & "].", 1, -1, CompareMethod.Text)

      ' Same rule as the master query: with no SET items, Nothing is returned and nothing is
      ' stored.
      If Right(sTableName, 2) = ", " Then
        sTableName = Left(sTableName, Len(sTableName) - 2) & " WHERE Symbol = " & "[parSymbol] AND Country=[parCountry] AND ExchangeName=[parExchange] and Type=[parSymbolType]"
        Get_SignalStatQuery = goGlobals.gdbProfile.CreateQueryDef(sName, sTableName)
      Else
        Get_SignalStatQuery = Nothing
      End If

    Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNSTACK)

      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf _
               & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNSTACK, False)

    End Try

  End Function


  '---------------------------------------------------------------------------------------
  ' Procedure : Get_UpdateSetupQuery()
  ' Date      : 2/18/03
  ' Purpose   : Returns a query that performs the updates necessary for updating setups
  '             by themselves (avoiding extra SQL's in updating setups only
  '
  ' Caution   : Must be used after focuslist<strat> records exist (rebuilt in RefreshConfig,
  '             or Update A/B Status if strategy new
  '---------------------------------------------------------------------------------------
  '
  <CLSCompliant(False)> _
  Public Function Get_UpdateSetupQuery(ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, _
    ByVal nCompression As Short, ByVal bDSS As Boolean) As DAO.QueryDef

    Const sPROC As String = "Get_SignalStatQuery"
    Dim sNSTACK As String = ""

    Try

      Dim sSQL As String
      Dim sFocusListTable As String
      Dim sName As String

      ' Names follow the same pattern as the signal-stat queries, but with "_UpdateSetup" in place
      ' of "SignalStats".
      If Len(sStrategy) > 0 Then
        sStrategy = "_" & sStrategy & "_" & nPeriodicity & "_" & nCompression
        sName = CStr(IIf(goGlobals.LabModeBegin, "LAB", "")) & "_UpdateSetup" & sStrategy
        If bDSS Then sStrategy = sStrategy & "-DSS"
      Else
        sName = CStr(IIf(goGlobals.LabModeBegin, "LAB", "")) & "_UpdateSetup"
      End If

      If bDSS Then sName = sName & "-DSS"

      Dim oQueryDef As DAO.QueryDef

      ' The in-memory cache is checked first, so repeat calls skip the refresh and the QueryDefs
      ' scan.
      If Not mcolUpdateQueries.TryGetValue(sName, oQueryDef) Then

        goGlobals.gdbProfile.QueryDefs.Refresh()

        Dim nCntr As Integer

        ' The scan does not exit early; with unique names, at most one entry matches.
        For nCntr = 0 To goGlobals.gdbProfile.QueryDefs.Count - 1
          If goGlobals.gdbProfile.QueryDefs(nCntr).Name = sName Then
            oQueryDef = goGlobals.gdbProfile.QueryDefs(nCntr)
          End If
        Next nCntr

        ' The query is created in the database only when no stored query has this name.
        If oQueryDef Is Nothing Then
          sFocusListTable = "FocusList" & sStrategy
          ' Only the setup text is declared as a parameter; the symbol, country, exchange and type
          ' values are supplied through the names used in the WHERE clause.
          sSQL = "PARAMETERS [parSetup] TEXT; UPDATE [" & sFocusListTable & "] SET [Setup] = [parSetup]" & " WHERE Symbol = [parSymbol] AND Country=[parCountry] AND ExchangeName=[parExchange] and Type=[parSymbolType]"
          oQueryDef = goGlobals.gdbProfile.CreateQueryDef(sName, sSQL)
        End If

        ' A query is cached whether it was found or created, so later calls return this same
        ' QueryDef.
        mcolUpdateQueries.Add(sName, oQueryDef)
      End If


      Get_UpdateSetupQuery = oQueryDef

    Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNSTACK)

      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf _
               & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNSTACK, False)

    End Try

  End Function

  '---------------------------------------------------------------------------------------
  ' Procedure : GetUpdateIndicatorsSQL()
  ' Date      : 6/3/03
  ' Purpose   : Updates the indicators for a given record in the focuslist table.
  '---------------------------------------------------------------------------------------
  '
  Public Function GetUpdateIndicatorsSQL(ByVal sPrefixTable As String) As String

    Const sPROC As String = "GetUpdateIndicatorsSQL"
    Dim sNSTACK As String = ""

    Try

      Dim sSQL As String
      Dim nCntr As Integer
      Dim nNumIndicators As Integer
      Dim saIndicators() As String
      Dim saColumns() As String

      ' GetIndicatorColumns fills both arrays and returns the count; it is called on goProfile,
      ' not on this instance.
      nNumIndicators = goProfile.GetIndicatorColumns(saColumns, saIndicators)

      ' With no indicators the result is an empty string, adding nothing to the caller's SET list.
      If nNumIndicators = 0 Then
        GetUpdateIndicatorsSQL = ""
        Exit Function
      End If

      For nCntr = 0 To nNumIndicators - 1
        ' Each column yields e.g. "FocusList.RSI = T.[RSI], " for the prefix "T."; the trailing
        ' comma is left for the caller to handle.
        sSQL = sSQL & "FocusList." & saColumns(nCntr) & " = " & sPrefixTable & "[" & saColumns(nCntr) & "], "
      Next nCntr

      GetUpdateIndicatorsSQL = sSQL

    Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNSTACK)

      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf _
               & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNSTACK, False)

    End Try

  End Function

  '---------------------------------------------------------------------------------------
  ' Procedure : GetUpdateSetupSQL()
  ' Date      : 6/3/03
  ' Purpose   : Updates the setup for a given record in the focuslist table.
  '---------------------------------------------------------------------------------------
  '
  Public Function GetUpdateSetupSQL(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sPrefixTable As String, ByVal bPCFields As Boolean, ByVal bQueryParameter As Boolean) As String

    Const sPROC As String = "GetUpdateSetupSQL"
    Dim sNSTACK As String = ""
    Dim sSQL As String
    Dim sFieldName As String
    Dim nPeriodicity1 As enuPeriodicity
    Dim nCompression1 As Short
    Dim sSFieldName As String

    Try
      Dim nCntr As Integer
      Dim sSPrefix As String

      ' A pipe-delimited list of accepted base field names; wrapping each candidate in pipes stops
      ' partial-name matches.
      sSPrefix = "|SETUP|"

      For nCntr = 0 To goGlobals.gdbProfile.TableDefs("FocusList").Fields.Count - 1
        sFieldName = goGlobals.gdbProfile.TableDefs("FocusList").Fields(nCntr).Name
        ' DeductPrefix splits a field name into periodicity, compression and base name; an
        ' unchanged base name means the field has no P/C prefix.
        CPeriod.DeductPrefix(sFieldName, nPeriodicity1, nCompression1, sSFieldName)
        ' And binds tighter than Or: a field qualifies when its base name is SETUP and it either
        ' has no prefix, or its prefix matches the requested periodicity and compression.
        If (sSFieldName <> sFieldName And nPeriodicity1 = nPeriodicity And nCompression1 = nCompression _
        Or sSFieldName = sFieldName) AndAlso InStr(sSPrefix, "|" & UCase(sSFieldName) & "|") > 0 Then
          ' The right-hand side is the table prefix, then "par" for query parameters, then the
          ' full or base field name. E.g. an empty prefix with bQueryParameter True and bPCFields
          ' False gives "FocusList.Setup = [parSetup], ".
          sSQL = sSQL & "FocusList." & sFieldName & " = " & sPrefixTable & "[" & _
          CStr(IIf(bQueryParameter, "par", "")) & CStr(IIf(bPCFields, sFieldName, sSFieldName)) & "], "
        End If
      Next nCntr

      ' When no field qualifies, sSQL was never assigned, so the result is Nothing rather than an
      ' empty string.
      GetUpdateSetupSQL = sSQL

    Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNSTACK)

      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf _
               & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNSTACK, False)

    End Try
  End Function

#End Region

End Class
