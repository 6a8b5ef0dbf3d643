' Partial CProfile members that save group-trader settings, build per-run analysis settings, fetch
' symbol lists, list enabled strategy files, and keep the number of bars loaded per period large
' enough to cover the test period. Bar-count checks flow from ValidateNumberOfBarsLoaded or
' ValidateNumberOfBarsLoadedVT into ValidateNumberOfBarsLoadedEx. When Ex finds that more bars are
' needed than the current limit, it calls SetDataLoadLimit, which writes the new limit to the
' PeriodSettings table, the matching goVote period and goGlobals.LimitBarsDaily. The members share
' mtSettings, moIni and the update and minimum periodicity fields, and
' ValidateNumberOfBarsLoadedEx does nothing until mbInitialized is set, which in this file only
' ValidateNumberOfBarsLoadedVT does. Each public member wraps its body in a Try whose exception
' filter decides whether the error is logged through modOTError.LogError.
Imports EldeLin
Imports System.IO
Imports dao

Partial Public Class CProfile
   Implements IWorld
   ''' <summary>
   ''' Writes seventeen keys to one ini section chosen by bETF, so ETF and group trader settings are
   ''' stored side by side under the same key names; tSettings is only read here.
   ''' </summary>
   Public Sub SaveGroupTraderSettings(ByVal bETF As Boolean, ByRef tSettings As TypeGroupTraderSettings) Implements IWorld.SaveGroupTraderSettings
      Const sMODULE As String = "CProfile.SaveGroupTraderSettings"
      Dim sProfSect As String
      Dim sMsg As String = String.Empty

      Try
         If bETF Then
            sProfSect = PROFILE_SECT_ETFTRADER
         Else
            sProfSect = PROFILE_SECT_GROUPTRADER
         End If
         moIni.SaveData(sProfSect, PROFILE_VOTING_ITEM_SORTFIELD, tSettings.sSortField)
         moIni.SaveData(sProfSect, PROFILE_VOTING_ITEM_TOPCHARTS, tSettings.nTopCharts)
         moIni.SaveData(sProfSect, PROFILE_VOTING_ITEM_LOOPBACK, tSettings.nLoopBack)
         moIni.SaveData(sProfSect, PROFILE_VOTING_ITEM_METHOD, tSettings.nVotingMethod)
         moIni.SaveData(sProfSect, PROFILE_VOTING_ITEM_PERCENT, tSettings.fPercentage)
         moIni.SaveData(sProfSect, PROFILE_VOTING_ITEM_ANALYZEALL, tSettings.bAnalyzeAll)
         moIni.SaveData(sProfSect, PROFILE_VOTING_ITEM_USENEW, tSettings.bUseNewAndReinforced)
         moIni.SaveData(sProfSect, PROFILE_VOTING_WEIGHTED, tSettings.bWeightedVoting)
         moIni.SaveData(sProfSect, PROFILE_ITEM_PLOTGROUPCHART, tSettings.bPlotGroupChart)
         moIni.SaveData(sProfSect, PROFILE_ITEM_FASTPLOT, tSettings.bFastPlotting)
         moIni.SaveData(sProfSect, PROFILE_ITEM_PLOTMAINSYMBOLONLY, tSettings.bPlotMainSymbolOnly)
         moIni.SaveData(sProfSect, PROFILE_ITEM_RUNSTRATEGIESONGROUPS, tSettings.bRunStrategiesOnGroupSymbols)
         ' The last five keys are literal strings rather than profile constants, so any code
         ' reading them back must use exactly these spellings.
         moIni.SaveData(sProfSect, "CorrelationPeriods", tSettings.nCorrelationPeriods)
         moIni.SaveData(sProfSect, "CorrelationEMAPeriods", tSettings.nCorrelationEMAPeriods)
         moIni.SaveData(sProfSect, "CorrelationSecantPeriods", tSettings.nCorrelationSecantPeriods)
         moIni.SaveData(sProfSect, "BetaCorrelationPeriods", tSettings.nBetaCorrelationPeriods)
         moIni.SaveData(sProfSect, "RelativeStrengthPeriods", tSettings.nRelativeStrengthPeriods)
      Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
         ' sMsg is handed to the filter and then appended to the logged stack under the native
         ' exception heading; when the filter returns False the exception is not caught here and
         ' propagates to the caller.
         EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg, False)
      End Try
   End Sub
   ''' <summary>
   ''' Builds a per-run settings value from mtSettings with market and stats dates taken from the
   ''' current time, cleared symbol backtest dates and bOptimizeAsNeeded off, then picks the
   ''' backtest end date; returns True only when a floating end date differed from the stored one
   ''' and was saved.
   ''' </summary>
   Public Function GetAnalyzeSettings(ByVal oTP As INSTradePeriodPC, ByVal nMinPeriodicity As enuPeriodicity,
                                      ByVal nMinCompression As Short, ByRef tSettings As TypeAnalyzeSettings) As Boolean Implements IWorld.GetAnalyzeSettings
      Const sMODULE As String = "CProfile.GetAnalyzeSettings"
      Dim sMsg As String = String.Empty
      Dim bModified As Boolean
      Dim dBTEndDate As Date
      Dim dNow As Date

      Try
         bModified = False
         '-----------------------------------------------------------------------------------------------------
         'Get the default voting period if one wasn't supplied
         '-----------------------------------------------------------------------------------------------------
         If nMinPeriodicity = enuPeriodicity.enuPeriodInvalid Then
            ' The substituted periodicity and compression are only used to build the default trade
            ' period when oTP is Nothing; a supplied oTP ignores them.
            nMinPeriodicity = mnMinPeriodicity
            nMinCompression = mnMinCompression
         End If
         If (oTP Is Nothing) Then
            oTP = GetDefaultTP(nMinPeriodicity, nMinCompression)
         End If
         '-----------------------------------------------------------------------------------------------------
         'Initialize the analysis settings
         '-----------------------------------------------------------------------------------------------------
         tSettings = mtSettings
         dNow = goGlobals.OT_Now()
         ' MakeTradeDate maps the current clock time onto oTP's bar dates, and the stats date
         ' starts out equal to it.
         tSettings.dMarketDate = oTP.MakeTradeDate(dNow)
         tSettings.dStatsDate = tSettings.dMarketDate
         tSettings.dSymBTStartDate = Date.MinValue
         tSettings.dSymBTEndDate = Date.MinValue
         tSettings.bOptimizeAsNeeded = False
         '-----------------------------------------------------------------------------------------------------
         'Calculate the backtest/floatest test end date
         '-----------------------------------------------------------------------------------------------------
         If (mtSettings.bFloatingBacktest) Then
            ' The end date is derived on the update periodicity and nLenFT, so after
            ' DisableFTInLabMode has zeroed nLenFT it is computed with no forward span.
            dBTEndDate = CalculateBTEndDate(oTP, tSettings.dMarketDate, mnUpdatePeriodicity, mnUpdateCompression, mtSettings.nLenFT)
            ' tSettings still holds the end date stored in mtSettings, so this detects a change
            ' since the last save; updating both mtSettings and the "Time Periods" ini entry makes
            ' the next call with the same date return False.
            If (tSettings.dBTEndDate <> dBTEndDate) Then
               'Save the new end date
               tSettings.dBTEndDate = dBTEndDate
               mtSettings.dBTEndDate = dBTEndDate
               moIni.SaveData("Time Periods", "BTEndDate", dBTEndDate)
               bModified = True
            End If
            '-----------------------------------------------------------------------------------------------------
            'If the backtest/floatest end date is not valid, reset it to the market date
            '-----------------------------------------------------------------------------------------------------
            If (tSettings.dBTEndDate <= #1/1/1970#) Then
               ' This fallback to the market date applies only to the returned settings and is
               ' neither saved nor reflected in bModified.
               tSettings.dBTEndDate = tSettings.dMarketDate
            End If
         Else
            ' Fixed mode copies the stored fixed end date and never sets bModified.
            tSettings.dBTEndDate = tSettings.dBTFixedEndDate
         End If

      Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
         ' After a logged exception execution continues to the Return, so the function yields
         ' bModified as it stood when the failure happened.
         EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg, False)
      End Try

      Return bModified
   End Function
   ''' <summary>
   ''' Creates a new late-bound CCtrlLanbeTro object by ProgID on each call and lets it fill
   ''' atSymbols and the count; True asks for the object's FLList with the flag True, False passes
   ''' an empty list name with the flag False. On a logged exception no Return runs, so the function
   ''' yields 0.
   ''' </summary>
   Public Function GetProfileSymbols(ByVal bCurrentListOnly As Boolean, ByRef atSymbols() As tSymbol) As Integer Implements IWorld.GetProfileSymbols
      Const sMODULE As String = "CProfile.GetProfileSymbols"
      Dim sMsg As String = String.Empty
      Dim oSigWatch As IOTLanbeTro
      Dim nNumSym As Integer

      Try
         oSigWatch = CreateObject("OS.CCtrlLanbeTro")
         If bCurrentListOnly Then
            oSigWatch.GetListSymbols(oSigWatch.FLList, True, atSymbols, nNumSym)
         Else
            oSigWatch.GetListSymbols("", False, atSymbols, nNumSym)
         End If
         Return nNumSym

      Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
         EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg, False)
      End Try
   End Function
   ''' <summary>
   ''' An empty sList, and Nothing too since VB string equality treats Nothing as empty, falls back
   ''' to FLList exactly like GetAllSymbols; any other name is passed with the flag True.
   ''' </summary>
   Public Function GetProfileListSymbols(ByVal sList As String, ByRef atSymbols() As tSymbol) As Integer Implements IWorld.GetProfileListSymbols
      Const sMODULE As String = "CProfile.GetProfileListSymbols"
      Dim sMsg As String = String.Empty
      Dim oSigWatch As IOTLanbeTro
      Dim nNumSym As Integer

      Try
         oSigWatch = CreateObject("OS.CCtrlLanbeTro")
         If (sList = String.Empty) Then
            oSigWatch.GetListSymbols(oSigWatch.FLList, True, atSymbols, nNumSym)
         Else
            oSigWatch.GetListSymbols(sList, True, atSymbols, nNumSym)
         End If
         Return nNumSym

      Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
         EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg, False)
      End Try
   End Function
   ''' <summary>
   ''' Same call as GetProfileSymbols with bCurrentListOnly True.
   ''' </summary>
   Public Function GetAllSymbols(ByRef atSymbols() As tSymbol) As Integer Implements IWorld.GetAllSymbols
      Const sMODULE As String = "CProfile.GetAllSymbols"
      Dim sMsg As String = String.Empty
      Dim oSigWatch As IOTLanbeTro
      Dim nNumSym As Integer

      Try
         oSigWatch = CreateObject("OS.CCtrlLanbeTro")
         oSigWatch.GetListSymbols(oSigWatch.FLList, True, atSymbols, nNumSym)
         Return nNumSym

      Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
         EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg, False)
      End Try
   End Function
   Public Function GetMySymbols(ByRef atSymbols() As tSymbol) As Integer Implements IWorld.GetMySymbols
      Const sMODULE As String = "CProfile.GetMySymbols"
      Dim sMsg As String = String.Empty
      Try
         Throw New NotImplementedException("GetMySymbols not implemented in CProfile")
      Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
         EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg, False)
      End Try
   End Function

   Public Sub ChartGroup(ByVal sGroup As String) Implements IWorld.ChartGroup
      Const sMODULE As String = "CProfile.ChartGroup"
      Dim sMsg As String = String.Empty
      Try
         Throw New NotImplementedException("ChartGroup not implemented in CProfile")
      Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
         EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg, False)
      End Try

   End Sub

   ''' <summary>
   ''' Returns, without extension, the names of strategy files in AppPath\Strategies whose name fits
   ''' MAX_STRATEGY_LEN and whose "Strategies" ini key is True, in Dir enumeration order; the result
   ''' is Nothing when none qualifies or after a logged exception.
   ''' </summary>
   Public Function GetEnabledStrategies() As String()
      Const sMODULE As String = "CProfile.GetEnabledStrategies"
      Dim sMsg As String = String.Empty
      Dim sStrategyPath As String
      Dim saEnabledStrats() As String
      Dim sStrategyName As String
      Dim nStrats As Integer
      Try
         sStrategyPath = AppPath & "\Strategies\*.ots"

         nStrats = 0
         Dim sStratFile As String
         sStratFile = Dir(sStrategyPath)
         Do Until Len(sStratFile) = 0
            ' Keeps only names whose extension is exactly ".ots", compared case-insensitively,
            ' whatever else the wildcard returned.
            If (StrComp(Path.GetExtension(sStratFile), ".ots", CompareMethod.Text) = 0) Then
               'Only select enabled strategies
               sStrategyName = Path.GetFileNameWithoutExtension(sStratFile)
               If Len(sStrategyName) <= MAX_STRATEGY_LEN Then
                  ' A missing key defaults to False, so a strategy file counts as disabled until
                  ' the profile enables it.
                  If (moIni.LoadData("Strategies", sStrategyName, False)) Then
                     ' The array grows by one element per match, so its length always equals
                     ' nStrats.
                     ReDim Preserve saEnabledStrats(0 To nStrats)
                     saEnabledStrats(nStrats) = sStrategyName
                     nStrats = nStrats + 1
                  End If
               End If
            End If
            ' Dir with no arguments continues the search begun with the pattern above; an empty
            ' result ends the loop.
            sStratFile = Dir()
         Loop
         Return saEnabledStrats
      Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
         EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg, False)
      End Try
   End Function
   ''' <summary>
   ''' Zeroing nLenFT removes the forward span from later GetAnalyzeSettings end dates and from
   ''' floating bar totals in ValidateNumberOfBarsLoadedEx; nothing here keeps the previous value.
   ''' </summary>
   Public Sub DisableFTInLabMode()
      Const sMODULE As String = "CProfile.DisableFTInLabMode"
      Dim sMsg As String = String.Empty
      Try
         mtSettings.nLenFT = 0
      Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
         EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg, False)
      End Try
   End Sub
   ''' <summary>
   ''' Pushes one bar limit to three places in order: the PeriodSettings row for the periodicity and
   ''' compression pair, the first goVote period with the same pair, and goGlobals.LimitBarsDaily.
   ''' </summary>
   Public Sub SetDataLoadLimit(ByVal nNumRec As Integer, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
      Const sMODULE As String = "CProfile.SetDataLoadLimit"
      Dim sMsg As String = String.Empty
      Dim sSql As String
      Try
         ' A pair with no PeriodSettings row makes the UPDATE change nothing, while goVote is
         ' still searched below.
         sSql = "UPDATE PeriodSettings SET Bars=" & nNumRec &
            " WHERE Periodicity=" & nPeriodicity & " AND Compression=" & nCompression
         goGlobals.gdbProfile.Execute(sSql)
         ' Only the first matching period is changed; a pair absent from goVote keeps only the
         ' database change.
         For nIdx As Integer = 0 To goVote.NumPeriods - 1
            If ((goVote(nIdx).Periodicity = nPeriodicity And goVote(nIdx).Compression = nCompression)) Then
               goVote(nIdx).MinRecs = nNumRec
               Exit For
            End If
         Next
         ' The daily limit is recomputed after the goVote update, so the new MinRecs is already
         ' included; outside EOD mode the limit is pinned to 1.
         If ProfileMode = enuProfileMode.enuEOD Then
            goGlobals.LimitBarsDaily = CalculateLimitBarDaily()
         Else
            goGlobals.LimitBarsDaily = 1
         End If
      Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
         EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg, False)
      End Try
   End Sub
   ''' <summary>
   ''' Returns how many oTP bars to load so the load reaches back far enough for the test period and
   ''' writes the start date chosen to dStartDateAdjusted; nNumRec is returned unchanged and
   ''' dStartDateAdjusted left untouched when no reference period is found or the fixed start date
   ''' is not valid for oTP.
   ''' </summary>
   Public Function AdjustNumRecForTestPeriod(ByVal oTP As INSTradePeriodPC, ByVal nNumRec As Integer,
                                               ByVal dNow As Date, ByRef dStartDateAdjusted As Date) As Integer
      Const sMODULE As String = "CProfile.AdjustNumRecForTestPeriod"
      Dim sMsg As String = String.Empty
      Dim dStartDate As Date
      Dim dMarketDate As Date
      Dim dProfStartDate As Date
      Dim dRefStartDate As Date
      Dim oRefTP As INSTradePeriodPC

      Try
         AdjustNumRecForTestPeriod = nNumRec
         If mtSettings.bFloatingBacktest Then
            ' The reference trade period uses the symbol, country and exchange of oTP at the
            ' update periodicity in GMT, so the start date is aligned to update bars rather than
            ' oTP bars.
            oRefTP = goTradePeriodMgr.GetReference(oTP.Symbol, oTP.Country, oTP.Exchange, mnUpdatePeriodicity, mnUpdateCompression, enuNSTimeZone.enuTZGMT, Nothing)
            If (oRefTP Is Nothing) Then Exit Function
            dMarketDate = oRefTP.MakeTradeDate(dNow)
            dStartDate = oTP.DateBarsAfter(dMarketDate, -nNumRec) 'This basically extends the load range to overcome warmup
            ' Passing the start through the reference period can move it to an earlier date; only
            ' then is the count rebuilt as the oTP bars from that earlier date to dNow.
            dRefStartDate = oRefTP.MakeTradeDate(dStartDate)
            If (dRefStartDate < dStartDate) Then
               AdjustNumRecForTestPeriod = oTP.NumTradeBarsBetween(dRefStartDate, dNow)  'Make sure enough bars are loaded
            End If
            dStartDateAdjusted = dRefStartDate
         Else
            'If the number of bars load does not extend into the backtest period adjust the number
            'to account for lookback by finding the difference between date of the bar that should
            'have currently been loaded based on the number of bars that should have been loaded in
            'hard coded/no floating test mode and the profile start date
            If (oTP.IsValidDate(mtSettings.dBTFixedStartDate)) Then
               dProfStartDate = oTP.MakeTradeDate(mtSettings.dBTFixedStartDate)
               dStartDate = oTP.DateBarsAfter(dNow, -nNumRec)
               ' Example: with nNumRec 300 and the fixed start 400 bars back, the start moves to
               ' 450 bars back and the count becomes the bars from there to dNow; with the fixed
               ' start only 100 bars back, 300 is kept and the start stays 300 bars back.
               If (dProfStartDate <= dStartDate) Then
                  'In this case, the profile start date is the earliest date needed just before the current bar, so
                  'set the start date to where it should be. Otherwise, just leave it alone.
                  dStartDate = oTP.DateBarsAfter(dProfStartDate, -50)
                  AdjustNumRecForTestPeriod = oTP.NumTradeBarsBetween(dStartDate, dNow)
               End If
               dStartDateAdjusted = dStartDate
            End If
         End If

      Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
         EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg, False)
      End Try
   End Function
   ''' <summary>
   ''' In EOD mode checks only the minimum period, using its MinRecs when that period exists and
   ''' goGlobals.LimitBarsDaily otherwise; in other modes checks every PeriodSettings row whose Use
   ''' field is nonzero. Returns True when any limit was raised and shows one warning unless
   ''' bSuppressWarnings.
   ''' </summary>
   Public Function ValidateNumberOfBarsLoaded(ByVal bSuppressWarnings As Boolean) As Boolean
      Const sMODULE As String = "CProfile.ValidateNumberOfBarsLoaded"
      Dim sMsg As String = String.Empty
      Dim rsTmp As Recordset
      Dim sSql As String
      Dim nNewbars As Integer
      Dim nCompression As Short
      Dim ePeriodicity As enuPeriodicity
      Dim nOldbars As Integer
      Dim bModified As Boolean

      Try
         bModified = False
         If ProfileMode = enuProfileMode.enuEOD Then
            'Validate bars loaded against min period lenght. All symbols must have at least that.
            nOldbars = goGlobals.LimitBarsDaily
            If (PeriodExists(mnMinPeriodicity, mnMinCompression)) Then
               nOldbars = GetPeriod(mnMinPeriodicity, mnMinCompression).MinRecs
            End If
            ' A True result means Ex has already raised the limit through SetDataLoadLimit, and
            ' nNewbars holds the rounded count shown in the message.
            If (ValidateNumberOfBarsLoadedEx(mnMinPeriodicity, mnMinCompression, nOldbars, mtSettings, nNewbars)) Then
               If Not (bSuppressWarnings) Then
                  MsgBox(TL("The total test period is longer than the amount of bars loaded." & vbNewLine &
                     "The number of bars loaded has been adjusted to %1 in order to match" & " the " & "test period.", Format(nNewbars)), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, TL("Not enough data"))
               End If
               bModified = True
            End If
         Else
            sSql = "SELECT * FROM PeriodSettings WHERE [Use]<>0"
            rsTmp = goGlobals.gdbProfile.OpenRecordset(sSql)
            While Not rsTmp.EOF
               ePeriodicity = rsTmp.Fields("Periodicity").Value
               nCompression = rsTmp.Fields("Compression").Value
               nOldbars = rsTmp.Fields("Bars").Value
               ' VB's Or evaluates both operands, so every row is validated even after an earlier
               ' one was raised; OrElse would skip the remaining rows.
               bModified = bModified Or ValidateNumberOfBarsLoadedEx(ePeriodicity, nCompression, nOldbars, mtSettings, nNewbars)
               rsTmp.MoveNext()
            End While
            rsTmp.Close()
            ' One summary warning after the loop, without counts, instead of one per period.
            If bModified And Not bSuppressWarnings Then
               MsgBox(TL("The total test period is longer than the amount of bars loaded." & vbNewLine &
                  "The number of bars loaded" & " has been adjusted to match the " & "test period."), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, TL("Not enough data"))
            End If
         End If

         Return bModified

      Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
         EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg, False)
      End Try
   End Function
   ''' <summary>
   ''' Reads the timeframe list saved in the ini, validates each entry through Ex, caps any raised
   ''' count at nLimitBars and saves it back to the ini and goVote; returns False at once when moIni
   ''' is Nothing.
   ''' </summary>
   Public Function ValidateNumberOfBarsLoadedVT(ByVal nPeriodFrom As enuPeriodicity,
                                          ByVal nCompressionFrom As Short, ByVal nLimitBars As Integer) As Boolean
      Const sMODULE As String = "CProfile.ValidateNumberOfBarsLoadedVT"
      Dim sMsg As String = String.Empty
      Dim ePeriodicity As enuPeriodicity
      Dim nCompression As Short
      Dim nOldbars As Integer
      Dim bModified As Boolean
      Dim sStratList As String
      Dim nNewbars As Integer

      Try
         sStratList = ""
         If (moIni Is Nothing) Then
            ValidateNumberOfBarsLoadedVT = False
            Exit Function
         End If
         ' Setting mbInitialized here lets ValidateNumberOfBarsLoadedEx run its checks; until then
         ' it returns False for every period.
         mbInitialized = True

         'Load all the periodicities to use; these were set previously by the VT dlgDataSettings form
         For nIdx As Integer = 0 To moIni.LoadData("Timeframes", "NumTimeframes", 0) - 1
            ' Missing entries fall back to defaults: zero timeframes, compression 1 and a bar
            ' count of LIMITBARSDAILYDEFAULT.
            ePeriodicity = CType(moIni.LoadData("Timeframes",
                  "Periodicity_" & CStr(nIdx), 2), enuPeriodicity)
            nCompression = moIni.LoadData("Timeframes",
                  "Compression_" & CStr(nIdx), 1)
            nOldbars = moIni.LoadData("Timeframes",
                  "BarsLoaded_" & CStr(nIdx), LIMITBARSDAILYDEFAULT)
            If (ValidateNumberOfBarsLoadedEx(ePeriodicity, nCompression, nOldbars, mtSettings, nNewbars)) Then
               bModified = True
               'Make sure the new number of bars is not more that nLimitBars, which is constrained by platform limit or max number
               'of BeginBar calls without a complete exit (+50 for complete check).
               If nNewbars > nLimitBars Then nNewbars = nLimitBars
               ' The cap is applied after Ex has already handed the uncapped count to
               ' SetDataLoadLimit, so PeriodSettings holds the uncapped value while the ini and
               ' goVote get the capped one; a needed 600 with nLimitBars 500 stores 500 here.
               moIni.SaveData("Timeframes", "BarsLoaded_" & CStr(nIdx), nNewbars)
               'Save back to the new vote object
               For nIdx2 As Integer = 0 To goVote.NumPeriods - 1
                  If ((goVote(nIdx2).Periodicity = ePeriodicity And goVote(nIdx2).Compression = nCompression)) Then
                     goVote(nIdx2).MinRecs = nNewbars
                     Exit For
                  End If
               Next
            End If
         Next
         ' One message per call, naming nLimitBars as the ceiling.
         If (bModified) Then
            'Display the message if it has been modified
            If (sStratList.Length > 0) Then sStratList = Left(sStratList, sStratList.Length - 2)
            MsgBox(TL("The total test period is longer than the amount of bars loaded." & vbNewLine &
               "The number of bars loaded has been adjusted to match the test period and no" & " more than the max " & nLimitBars & " bars. "), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, TL("Not enough data"))
         End If
         ValidateNumberOfBarsLoadedVT = bModified

      Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
         EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg, False)
      End Try
   End Function

   Public Sub UpdatePlots() Implements IWorld.UpdatePlots
      Const sMODULE As String = "CProfile.UpdatePlots"
      Dim sMsg As String = String.Empty
      Try
         Throw New NotImplementedException("CProfile.UpdatePlots is not implemented")
      Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
         EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg, False)
      End Try
   End Sub

   ''' <summary>
   ''' Returns the largest MinRecs scaled by a per-periodicity factor, never less than 1; for
   ''' example a daily compression-1 period with 300 records gives 22 × 300 = 6600, beating a weekly
   ''' compression-1 period with 100 records at 65 × 100 = 6500. Bar types not tied to time, and any
   ''' periodicity not listed, use a factor of 1.
   ''' </summary>
   Private Function CalculateLimitBarDaily() As Integer
      Dim fFactor As Single

      CalculateLimitBarDaily = 1
      For nIdx As Integer = 0 To goVote.NumPeriods - 1
         Select Case goVote(nIdx).Periodicity
         Case enuPeriodicity.enuPeriodMinutes
            fFactor = 1 * goVote(nIdx).Compression
         Case enuPeriodicity.enuPeriodMinutes
            fFactor = 5 * goVote(nIdx).Compression
         Case enuPeriodicity.enuPeriodDaily
            fFactor = 22 * goVote(nIdx).Compression
         Case enuPeriodicity.enuPeriodWeekly
            fFactor = 65 * goVote(nIdx).Compression
         Case enuPeriodicity.enuPeriodMonthly
            fFactor = 260 * goVote(nIdx).Compression
         Case enuPeriodicity.enuPeriodRenko, enuPeriodicity.enuPeriodPointAndFigure, enuPeriodicity.enuPeriodThreeLineBreak, enuPeriodicity.enuPeriodRange, enuPeriodicity.enuPeriodVolume, enuPeriodicity.enuPeriodKagi
            fFactor = 1
         Case Else
            fFactor = 1
         End Select
         If fFactor * goVote(nIdx).MinRecs > CalculateLimitBarDaily Then CalculateLimitBarDaily = fFactor * goVote(nIdx).MinRecs
      Next
   End Function

   ''' <summary>
   ''' Function to determine if I have any time based periods
   ''' </summary>
   Public Function HasIntradayPeriodicities() As Boolean
      Const sMODULE As String = "CProfile.HasIntradayPeriodicities"
      Dim sMsg As String = String.Empty
      Try
         ' Returns on the first intraday period found; an empty goVote gives False.
         For lIdx As Integer = 0 To goVote.NumPeriods - 1
            If CPeriod.IsIntradayPeriodicity(goVote(lIdx).Periodicity) Then
               Return True
            End If
         Next
         Return False
      Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
         EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg, False)
      End Try
   End Function
   ''' <summary>
   ''' Works out the bars needed for the test period on one time-based period and, when that exceeds
   ''' nOldbars, raises the limit through SetDataLoadLimit and returns True; before initialization,
   ''' with an invalid update periodicity or for periods not tied to time it returns False and
   ''' leaves nTotalBars unchanged.
   ''' </summary>
   Private Function ValidateNumberOfBarsLoadedEx(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short,
                                            ByVal nOldbars As Integer, ByVal tSettings As TypeAnalyzeSettings, ByRef nTotalBars As Integer) As Boolean

      '==============================================================================
      ' Purpose:
      '   Validate the bars loaded parameter compared to the backtest/fixed test period
      '==============================================================================
      Dim oTP As INSTradePeriodPC
      Dim nActualLenBT As Integer
      Dim dStartDate As Date
      Dim dBTEndDate As Date
      Dim dEndDate As Date
      Dim dNow As Date

      ' Not and Or both evaluate fully here, and either condition alone is enough to skip
      ' validation.
      If Not mbInitialized Or (mnUpdatePeriodicity = enuPeriodicity.enuPeriodInvalid) Then Return False
      If Not CPeriod.IsTimeBased(nPeriodicity) Then Return False
      oTP = goTradePeriodMgr(nPeriodicity, nCompression)

      'Calculate the backtest end date ==> nActualLenBT
      '   When the end date is the market date, nActualLenBT should be zero
      '   When the end date is the date of the previous trade bar, nActualLenBT should be one
      '   Etc...

      If (tSettings.bFloatingBacktest) Then
         ' The floating end date is computed exactly as in GetAnalyzeSettings, but on this
         ' period's own trade dates.
         dNow = goGlobals.OT_Now()
         dBTEndDate = CalculateBTEndDate(oTP, oTP.MakeTradeDate(dNow), mnUpdatePeriodicity, mnUpdateCompression, tSettings.nLenFT)
         dEndDate = NextBTDate(dBTEndDate)
         nActualLenBT = oTP.NumTradeBarsBetween(dBTEndDate, dEndDate)
         ' Example: nLenBT 200 plus one bar between the end date and the next backtest date, then
         ' nLenFT 20 and a 50-bar pad, gives 271 before rounding.
         nTotalBars = tSettings.nLenBT + nActualLenBT
         nTotalBars = nTotalBars + tSettings.nLenFT + 50
      Else
         dStartDate = tSettings.dBTFixedStartDate
         ' Fixed mode counts bars from the fixed start to now plus 50 and adds no nLenFT.
         nTotalBars = oTP.NumTradeBarsBetween(dStartDate, goGlobals.OT_Now()) + 50
      End If

      'Round intervals of 50
      nTotalBars = (nTotalBars \ 50 + 1) * 50

      'Make sure we have at least 50 bars more than longest period BBs, SMAs, etc.
      If nTotalBars > nOldbars Then
         ' The total compared above has been rounded up by integer division plus one step, so 271
         ' becomes (5 + 1) × 50 = 300 and an exact 250 also becomes 300; the rounded value always
         ' exceeds the raw count.
         SetDataLoadLimit(nTotalBars, nPeriodicity, nCompression)
         ValidateNumberOfBarsLoadedEx = True
      Else
         ValidateNumberOfBarsLoadedEx = False
      End If

   End Function

End Class
