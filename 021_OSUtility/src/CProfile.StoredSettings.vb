' Builds Jet SQL fragments that copy statistics columns into the FocusList table and score how far
' each row's signals agree with a master signal. It also loads and saves profile settings through
' moIni. GetUpdateStatsSQL walks the FocusList columns, keeps those that belong to the requested
' period, and for SignalPercentage delegates to GetMasterSignalCount_SQL, which
' SetMasterSignalCount also uses to run UPDATEs for each voting period. The date helpers step back
' from the market date and map the result onto the update periodicity's trade dates, using
' mnUpdatePeriodicity, mnUpdateCompression and mtSettings, which LoadTestSettings fills. Every
' Load/Save method reads moIni, so SetProfileIni must run first. Exceptions accepted by
' FilterNativeException are logged and not rethrown, so a function then returns its type's default
' value.
Option Strict Off
Option Explicit On

Imports dao

Imports System.Runtime.InteropServices

Imports EldeLin
Imports EldeLin.modCurrentDirectory
Imports EldeLin.modOTError
Imports EldeLin.modOTStatus
Imports EldeLin.modUtility
Imports EldeLin.modVCSDB
Imports EldeLin.modMasterSignalDefinitions
Imports EldeLin.Constants

Partial Public Class CProfile
    Implements IDisposable, IWorld

    ''' <summary>
    ''' Returns a comma-separated list of "FocusList.X = source" assignments, each ending in ", ",
    ''' so the caller must strip the trailing separator. sSQL starts as Nothing and VB concatenation
    ''' treats that as empty, but if no column qualifies the function returns Nothing. Example with
    ''' an empty prefix, bQueryParameter True and bPCFields False: an unprefixed SIG column gives
    ''' "FocusList.SIG = [parSIG], ".
    ''' </summary>
    Public Function GetUpdateStatsSQL(ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short, ByVal sPrefixTable As String, ByVal bPCFields As Boolean, ByVal bQueryParameter As Boolean, ByVal bSignalPercent As Boolean, ByVal bDSS As Boolean) As String
        Dim sNativeInfo As String = String.Empty
        Dim sSQL_Sub As String
        Dim sSQL As String

        Dim rs As DAO.Recordset
        Dim dbConfig As DAO.Database
        Dim sField As String
        Dim sBasePFName As String

        Dim nPeriodicity_Field As EldeLin.enuPeriodicity
        Dim nCompression_Field As Short
        Dim sSigCountText As String


        Try

            ' Names are stored between pipes, and the lookup below also wraps the name in pipes.
            ' An exact-token match is therefore required, so "SIG" does not match inside "GSIG" or
            ' "SIGTYPE".
            sSQL_Sub = "|SIG|ADV|BARS|SIGTYPE|ADVISORCUTOFF|STRATEGY|BTHR|BTAPR|BTPROFPCT|BTNL|BTNS|BTNT|BTPL|BTPS|BTPT|BTZS|BTTDAYS|FTHR|FTAPR|FTPROFPCT|FTNL|FTNS|FTNT|FTPL|FTPS|FTPT|FTZS|FTTDAYS|ATR|BPY|"
            ' DSS mode swaps the pattern and group columns for DSSRANK. This must stay in step
            ' with the parameter list that CreateDefaultParameters declares for the same flag.
            If Not bDSS Then
                sSQL_Sub = sSQL_Sub & "GSIG|GSIGCOUNT|FULCRUM|PAT|PNAME|STR|PD|"
                sSQL_Sub = sSQL_Sub & "PBARS|"
            Else
                sSQL_Sub = sSQL_Sub & "DSSRANK|"
            End If

            ' The TableDefs lookup is repeated on each pass. The column count is read once when
            ' the loop starts.
            For nField As Integer = 0 To goGlobals.gdbProfile.TableDefs("FocusList").Fields.Count - 1
                sField = goGlobals.gdbProfile.TableDefs("FocusList").Fields(nField).Name

                ' DeductPrefix splits a column name into period, compression and base name.
                CPeriod.DeductPrefix(sField, nPeriodicity_Field, nCompression_Field, sBasePFName)
                ' A column is taken when its base name differs from its full name and its period
                ' and compression equal the request. It is also taken when the two names are
                ' equal, that is, the column carries no period prefix.
                If ((sBasePFName <> sField) And _
                    (nPeriodicity_Field = nPeriodicity) And _
                    (nCompression_Field = nCompression)) Or _
                    (sBasePFName = sField) Then

                    ' The match is case-insensitive through UCase. bPCFields decides whether the
                    ' source column keeps the full period-prefixed name or only the base name.
                    ' bQueryParameter adds "par" so the source becomes a declared query parameter.
                    If InStr(sSQL_Sub, "|" & UCase(sBasePFName) & "|") > 0 Then
                        sSQL = sSQL & "FocusList." & sField & " = " & sPrefixTable & "[" & IIf(bQueryParameter, "par", "") & IIf(bPCFields, sField, sBasePFName) & "], "
                    End If

                    ' SigRunDate is not in the token list, so it gets its own assignment. It still
                    ' needs to pass the period test above.
                    If UCase$(sField) = "SIGRUNDATE" Then
                        sSQL = sSQL & "FocusList." & "SigRunDate" & " = " & sPrefixTable & "[" & IIf(bQueryParameter, "par", "") & "SigRunDate], "
                    End If

                    ' Only this column needs the signal columns from the configuration database.
                    ' The query keeps rows of class 'S' that are flagged in either the
                    ' SymbolType-specific FL or FLEasy column. Each row's "field" value names a
                    ' FocusList column.
                    If bSignalPercent And (UCase(sBasePFName) = "SIGNALPERCENTAGE") Then
                        dbConfig = goDBEngine.OpenDatabase(goProfile.ConfigurationDatabase, True)
                        rs = dbConfig.OpenRecordset( _
                             "SELECT * FROM columns WHERE (" & SymbolType & "FL > 0 OR " & SymbolType & "FLEasy > 0) and Class = 'S' ", _
                             DAO.RecordsetTypeEnum.dbOpenDynaset)
                        ' The Finally closes the recordset and the database even if building the
                        ' count expression fails.
                        Try
                            sSigCountText = GetMasterSignalCount_SQL(nPeriodicity, nCompression, sPrefixTable, rs, bQueryParameter)
                        Finally
                            rs.Close()
                            dbConfig.Close()
                        End Try
                        ' The returned fragment already begins with
                        ' "[FocusList].SignalPercentage=", so it fits the same "column = value, "
                        ' pattern.
                        sSQL = sSQL & sSigCountText & ", "
                    End If
                End If
            Next nField

            GetUpdateStatsSQL = sSQL
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Runs one UPDATE on the profile database for each period in goVote. It uses "FocusList." as
    ''' the prefix and no query parameters, so the master signal is read from the row's own Sig
    ''' column. This method has no Try block, so DAO errors reach the caller.
    ''' </summary>
    Private Sub SetMasterSignalCount(ByVal rsSignals As DAO.Recordset)
        Dim oPeriod As CPeriod
        Dim sSQL As String
        Dim tdFL As DAO.TableDef
        Dim sSignalPercent As String

        tdFL = goGlobals.gdbProfile.TableDefs("focuslist")
        rsSignals.MoveFirst()
        For nPeriodIndex As Integer = 0 To goVote.NumPeriods - 1
            oPeriod = goVote(nPeriodIndex)
            sSignalPercent = "SignalPercentage"
            ' Profiles whose FocusList has no SignalPercentage column are skipped, with no UPDATE
            ' issued.
            If DAOFieldExists(tdFL, sSignalPercent) Then
                sSQL = "UPDATE FocusList SET "
                sSQL = sSQL & GetMasterSignalCount_SQL(oPeriod.Periodicity, oPeriod.Compression, "FocusList.", rsSignals, False)
                goGlobals.gdbProfile.Execute(sSQL)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds "[FocusList].SignalPercentage=Fix(100.0*(sum)/(1+N))", where N is the number of
    ''' signal rows. The master signal adds 1 when it is in -1..-6, -8 or -9. Each signal column
    ''' adds 1 when it and the master both fall in the group {-1,-3,-5,-8}, or both fall in
    ''' {-2,-4,-6,-9}. Example: master -1 with columns -3, -2 and 0 gives (1+1+0+0)/4, which is 50.
    ''' Fix truncates, so 2/3 gives 66.
    ''' </summary>
    <CLSCompliant(False)> Public Function GetMasterSignalCount_SQL(ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short, ByVal sPrefixTable As String, ByVal rsSignals As DAO.Recordset, ByVal bQueryParameter As Boolean) As String
        Dim sNativeInfo As String = String.Empty
        Dim sSQL_Sub_Count As String
        Dim sTable As String
        Dim sField As String

        Try
            ' A query parameter is referenced by its bare name, so the table prefix is ignored in
            ' that case.
            sTable = IIf(bQueryParameter, "parSIG", sPrefixTable & "[Sig]")

            sSQL_Sub_Count = "[FocusList].SignalPercentage" & "=" & "Fix(100.0*(" & "IIf(" & sTable & " IN (-1, -2, -3, -4, -5, -6, -8, -9), 1, 0) + "

            ' With no signal rows, the sum holds only the master term and the divisor is 1, so the
            ' result is 100 or 0.
            If rsSignals.RecordCount > 0 Then
                rsSignals.MoveFirst()
                Do While Not rsSignals.EOF
                    ' The name is trimmed and bracketed so stored padding or unusual characters do
                    ' not break the SQL.
                    sField = Trim$(rsSignals.Fields("field").Value)
                    sSQL_Sub_Count = sSQL_Sub_Count & _
                        "IIF(( (" & "FocusList.[" & sField & "] IN (-1, -3, -5, -8)) AND (" & sTable & " IN (-1, -3, -5, -8)) ) OR " & _
                        " ( (" & "FocusList.[" & sField & "] IN (-2, -4, -6, -9)) AND (" & sTable & " IN (-2, -4, -6, -9)) ), 1, 0) + "
                    rsSignals.MoveNext()
                Loop
            End If
            ' Left drops the trailing "+ " left by the last term. The loop has reached EOF, so a
            ' dynaset's RecordCount now reflects every row and the divisor is the full count.
            sSQL_Sub_Count = Left$(sSQL_Sub_Count, Len(sSQL_Sub_Count) - 2) & ")/(1+" & rsSignals.RecordCount & "))"

            GetMasterSignalCount_SQL = sSQL_Sub_Count

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Produces the Jet PARAMETERS header that GetUpdateStatsSQL needs when bQueryParameter is
    ''' True. Each name here must match a "par"-prefixed source there, and Jet compares names
    ''' without case, so parSIGRUNDATE also serves parSigRunDate. The last entry ends with ";" to
    ''' close the declaration, which is why both branches end differently from the rest.
    ''' </summary>
    Private Function CreateDefaultParameters(ByVal bDSS As Boolean) As String
        Dim sSQL As String
        Dim sParPrefix As String

        sParPrefix = "[par"

        sSQL = "PARAMETERS "

        sSQL = sSQL & sParPrefix & "SIG] LONG, "
        sSQL = sSQL & sParPrefix & "ADV] LONG, "
        sSQL = sSQL & sParPrefix & "BARS] LONG, "
        ' ATR, and GSIGCOUNT below, are declared FLOAT. The other numeric parameters are LONG, so
        ' fractional values passed for them would be converted to integers.
        sSQL = sSQL & sParPrefix & "ATR] FLOAT, "
        sSQL = sSQL & sParPrefix & "BPY] LONG, "
        sSQL = sSQL & sParPrefix & "SIGTYPE] LONG, "
        sSQL = sSQL & sParPrefix & "ADVISORCUTOFF] LONG, "
        sSQL = sSQL & sParPrefix & "STRATEGY] TEXT, "
        sSQL = sSQL & sParPrefix & "SIGRUNDATE] DATETIME, "
        sSQL = sSQL & sParPrefix & "BTHR] LONG, "
        sSQL = sSQL & sParPrefix & "BTAPR] LONG, "
        sSQL = sSQL & sParPrefix & "BTPROFPCT] LONG, "
        sSQL = sSQL & sParPrefix & "BTTDAYS] LONG, "
        sSQL = sSQL & sParPrefix & "BTNL] LONG, "
        sSQL = sSQL & sParPrefix & "BTNS] LONG, "
        sSQL = sSQL & sParPrefix & "BTNT] LONG, "
        sSQL = sSQL & sParPrefix & "BTPL] LONG, "
        sSQL = sSQL & sParPrefix & "BTPS] LONG, "
        sSQL = sSQL & sParPrefix & "BTPT] LONG, "
        sSQL = sSQL & sParPrefix & "BTZS] LONG, "
        sSQL = sSQL & sParPrefix & "FTHR] LONG, "
        sSQL = sSQL & sParPrefix & "FTAPR] LONG, "
        sSQL = sSQL & sParPrefix & "FTPROFPCT] LONG, "
        sSQL = sSQL & sParPrefix & "FTTDAYS] LONG, "
        sSQL = sSQL & sParPrefix & "FTNL] LONG, "
        sSQL = sSQL & sParPrefix & "FTNS] LONG, "
        sSQL = sSQL & sParPrefix & "FTNT] LONG, "
        sSQL = sSQL & sParPrefix & "FTPL] LONG, "
        sSQL = sSQL & sParPrefix & "FTPS] LONG, "
        sSQL = sSQL & sParPrefix & "FTPT] LONG, "
        sSQL = sSQL & sParPrefix & "FTZS] LONG, "

        If Not bDSS Then
            sSQL = sSQL & sParPrefix & "PAT] TEXT, "
            sSQL = sSQL & sParPrefix & "PNAME] TEXT, "
            sSQL = sSQL & sParPrefix & "PD] LONG, "
            sSQL = sSQL & sParPrefix & "STR] LONG, "
            sSQL = sSQL & sParPrefix & "PBARS] LONG, "
            sSQL = sSQL & sParPrefix & "GSIG] LONG, "
            sSQL = sSQL & sParPrefix & "GSIGCOUNT] FLOAT, "
            sSQL = sSQL & sParPrefix & "FULCRUM] LONG; "
        Else
            sSQL = sSQL & sParPrefix & "DSSRANK] LONG; "
        End If

        CreateDefaultParameters = sSQL
    End Function

    ''' <summary>
    ''' The class takes over the given CIni. The one already held is disposed first, so callers must
    ''' not keep using the old instance, and they should not pass in the instance already held.
    ''' </summary>
    Public Sub SetProfileIni(ByVal oProfileIni As CIni)
        Dim sNativeInfo As String = String.Empty

        Try
            If Not moIni Is Nothing Then
                moIni.Dispose()
            End If

            moIni = oProfileIni
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' If oTP is Nothing, the trade period at the minimum periodicity and compression is used.
    ''' nLenFT only acts as a switch (any nonzero value). The bar count actually stepped back is
    ''' mtSettings.nLenFT, passed negated to DateBarsAfter. An invalid market date is kept
    ''' unchanged. The result is then mapped to a trade date of the symbol's GMT reference at the
    ''' update periodicity.
    ''' </summary>
    Public Function CalculateBTEndDate(ByVal oTP As INSTradePeriodPC, ByVal dMarketDate As Date, ByVal nUpdatePeriodicity As EldeLin.enuPeriodicity, ByVal nUpdateCompression As Short, ByVal nLenFT As Integer) As Date
        Dim sNativeInfo As String = String.Empty
        Dim dBTEndDate As Date

        Try
            If oTP Is Nothing Then
                oTP = goTradePeriodMgr(mnMinPeriodicity, mnMinCompression)
            End If
            If nLenFT Then
                If oTP.IsValidDate(dMarketDate) Then
                    dBTEndDate = oTP.DateBarsAfter(dMarketDate, -mtSettings.nLenFT)
                Else
                    dBTEndDate = dMarketDate
                End If
            Else
                dBTEndDate = dMarketDate
            End If

            dBTEndDate = goTradePeriodMgr.GetReference( _
                oTP.Symbol, _
                oTP.Country, _
                oTP.Exchange, _
                nUpdatePeriodicity, _
                nUpdateCompression, _
                enuNSTimeZone.enuTZGMT, _
                Nothing).MakeTradeDate(dBTEndDate)

            CalculateBTEndDate = dBTEndDate

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ' I think we're just getting the next bar based on last bar's date
    Public Function NextBTDate(ByVal dPrevBTDate As Date) As Date
        ' Steps one bar forward on the trade-period calendar for the update periodicity and
        ' compression. Those values come from LoadTestSettings.
        Dim sNativeInfo As String = String.Empty
        Dim oTP As INSTradePeriodPC
        Dim dHoldDate As Date

        Try
            ' Just in case...
            oTP = goTradePeriodMgr(mnUpdatePeriodicity, mnUpdateCompression)
            ' If the previous date is not a valid bar date, GetDateBounds is called first, before
            ' stepping.
            If Not oTP.IsValidDate(dPrevBTDate) Then
                oTP.GetDateBounds(dPrevBTDate, dHoldDate)
            End If
            NextBTDate = oTP.DateBarsAfter(dPrevBTDate, 1)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' A date on or before 1/1/1970 is clamped to that date and never reaches the trade-period
    ''' code. Any later date goes through CalculateBTEndDate with the update period and
    ''' mtSettings.nLenFT.
    ''' </summary>
    Public Function MakeBTDate(ByVal oTP As INSTradePeriodPC, ByVal dDate As Date) As Date
        Dim sNativeInfo As String = String.Empty

        Try
            If dDate <= #1/1/1970# Then
                MakeBTDate = #1/1/1970#
            Else
                MakeBTDate = CalculateBTEndDate( _
                    oTP, _
                    dDate, _
                    mnUpdatePeriodicity, _
                    mnUpdateCompression, _
                    mtSettings.nLenFT)
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Fills mtSettings for an analyze pass from the "Time Periods" and "Profit Calculation"
    ''' sections. Any key that is missing falls back to the default passed to LoadData, mostly
    ''' 1/1/1998 for dates.
    ''' </summary>
    Public Sub LoadTestSettings()
        Dim sNativeInfo As String = String.Empty
        Dim dHoldDate As Date

        Try
            With mtSettings
                .nPass = enuNeuralNetworkPass.enuAnalyze
                .bOptimized = False
                .dLastOptimized = #1/1/1998#
                .nAnalyzedStrategies = enuAnalyzedStrategies.enuSpecified
                .bFixedMarketDate = moIni.LoadData("Time Periods", "FixedMarketDate", False)
                If .bFixedMarketDate Then
                    .dMarketDate = moIni.LoadData("Time Periods", "MarketDate", #1/1/1998#)
                Else
                    .dMarketDate = #1/1/1998#
                End If
                ' The statistics date always starts equal to the market date.
                .dStatsDate = .dMarketDate
                .nLenBT = moIni.LoadData("Time Periods", "LenBT", 250)
                ' In lab mode the forward-test length is forced to 0. CalculateBTEndDate then
                ' returns the market date without stepping back.
                If goGlobals.LabModeBegin Then
                    .nLenFT = 0
                Else
                    .nLenFT = moIni.LoadData("Time Periods", "LenFT", 0)
                End If
                .bFloatingBacktest = moIni.LoadData("Time Periods", "FloatingBacktest", True)
                .bDynamicBacktest = moIni.LoadData("Time Periods", "DynamicBacktest", False)
                .dBTFixedStartDate = moIni.LoadData("Time Periods", "FixedStartDate", #1/1/1998#)
                .dBTFixedEndDate = moIni.LoadData("Time Periods", "FixedEndDate", #1/1/1998#)
                ' Make sure user did not mix up order of start/end dates
                If .dBTFixedStartDate > .dBTFixedEndDate Then
                    ' Yes, they mixed up the order
                    dHoldDate = .dBTFixedStartDate
                    .dBTFixedStartDate = .dBTFixedEndDate
                    .dBTFixedEndDate = dHoldDate
                End If
                .bFloatingForwadTest = moIni.LoadData("Time Periods", "FloatingForwardTest", True)
                .dFTFixedStartDate = moIni.LoadData("Time Periods", "ForwardStartDate", #1/1/1998#)
                .dFTFixedEndDate = moIni.LoadData("Time Periods", "ForwardEndDate", #1/1/1998#)
                ' Make sure user did not mix up order of start/end dates
                If .dFTFixedStartDate > .dFTFixedEndDate Then
                    ' Yes, they mixed up the order
                    dHoldDate = .dFTFixedStartDate
                    .dFTFixedStartDate = .dFTFixedEndDate
                    .dFTFixedEndDate = dHoldDate
                End If

                ' The update period is kept both in member fields, which NextBTDate and MakeBTDate
                ' read, and in mtSettings. This method must therefore run before those date
                ' helpers.
                mnUpdatePeriodicity = moIni.LoadData("Time Periods", "UpdatePeriodicity", 4)
                mnUpdateCompression = moIni.LoadData("Time Periods", "UpdateCompression", 1S)
                .nUpdatePeriodicity = mnUpdatePeriodicity
                .nUpdateCompression = mnUpdateCompression

                ' The backtest end date is taken from the INI as stored, not recomputed through
                ' CalculateBTEndDate.
                mtSettings.dBTEndDate = moIni.LoadData("Time Periods", "BTEndDate", #1/1/1998#)

                ' Profit calculation properties
                .tCommissions.nCalculationMethod = moIni.LoadData("Profit Calculation", "CalculationMethod", CInt(enuCalculationMethod.enuCalculationMethodNet))
                ' Slippage and both commissions default to 0. The calculation method defaults to
                ' Net and is stored as an Integer.
                .tCommissions.fSlippage = moIni.LoadData("Profit Calculation", "Slippage", 0.0F)
                .tCommissions.fEntryCommission = moIni.LoadData("Profit Calculation", "EntryCommission", 0.0F)
                .tCommissions.fExitCommission = moIni.LoadData("Profit Calculation", "ExitCommission", 0.0F)
            End With

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Sub LoadAnalysisSettings()
        Dim sNativeInfo As String = String.Empty

        Try
            ' Reads the forming-bar and prior-bar-completion options into members. Both frequency
            ' keys except the intraday one default to MAX_PROFILE_LEN.
            mbAnalyzeFormingBars = moIni.LoadData("Analysis", "AnalyzeFormingBars", False)
            mbAnalyzePriorBarCompletion = moIni.LoadData("Analysis", "AnalyzePriorBarCompletion", False)
            mnFormingBarsIntradayFrequency = moIni.LoadData("Analysis", "FormingBarsIntradayFrequency", 3)
            mnFormingBarsEODFrequency = moIni.LoadData("Analysis", "FormingBarsEODFrequency", MAX_PROFILE_LEN)
            mnSecondsPriorBarCompletion = moIni.LoadData("Analysis", "SecondsPriorBarCompletion", MAX_PROFILE_LEN)
            ' The default is True for an invalid profile mode, or for EOD mode with portfolio
            ' simulation. Or and And evaluate both operands, so RunPortfolioSimulation is read
            ' even when the mode is invalid.
            mbEnableDataForReports = moIni.LoadData("Analysis", "EnableDataForReports", mnProfileMode = enuProfileMode.enuInvalid Or (mnProfileMode = enuProfileMode.enuEOD And RunPortfolioSimulation))

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the three calculation-price globals for Renko, range bar and PF bars from
    ''' PERIODSETTINGS_TABLE. Each defaults to close.
    ''' </summary>
    Public Sub LoadNTBPeriodSettings()
        Dim sNativeInfo As String = String.Empty

        Try
            goGlobals.RenkoCalculationPrice = moIni.LoadData(PERIODSETTINGS_TABLE, "RenkoCalculationPrice", enuNTBCalcPrice.enuClose)
            goGlobals.RangeBarCalculationPrice = moIni.LoadData(PERIODSETTINGS_TABLE, "RangeBarCalculationPrice", enuNTBCalcPrice.enuClose)
            goGlobals.PFCalculationPrice = moIni.LoadData(PERIODSETTINGS_TABLE, "PFCalculationPrice", enuNTBCalcPrice.enuClose)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the same three keys that LoadNTBPeriodSettings reads, converting the enums to Integer
    ''' so the values round-trip.
    ''' </summary>
    Public Sub SaveNTBPeriodSettings() Implements IWorld.SaveNTBPeriodsSettings
        Dim sNativeInfo As String = String.Empty

        Try
            moIni.SaveData(PERIODSETTINGS_TABLE, "RenkoCalculationPrice", CInt(goGlobals.RenkoCalculationPrice))
            moIni.SaveData(PERIODSETTINGS_TABLE, "RangeBarCalculationPrice", CInt(goGlobals.RangeBarCalculationPrice))
            moIni.SaveData(PERIODSETTINGS_TABLE, "PFCalculationPrice", CInt(goGlobals.PFCalculationPrice))

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Fills the caller's structure in place from the ETF-trader or group-trader section. The flag
    ''' also sets the defaults that differ: sort field, weighted voting, and running strategies on
    ''' group symbols. If a filtered exception is logged partway, the fields not yet read keep
    ''' whatever values the caller passed in.
    ''' </summary>
    Public Sub LoadGroupTraderSettings(ByVal bETF As Boolean, ByRef tSettings As TypeGroupTraderSettings) Implements IWorld.LoadGroupTraderSettings
        Dim sNativeInfo As String = String.Empty
        Dim sSection As String
        Dim sSortDefault As String
        Dim bUseMeasure As Boolean
        Dim bWeighted As Boolean

        Try
            If bETF Then
                sSection = PROFILE_SECT_ETFTRADER
                sSortDefault = "Weight"
                bUseMeasure = True
                bWeighted = True
            Else
                sSection = PROFILE_SECT_GROUPTRADER
                sSortDefault = "GCorr"
                bUseMeasure = False
                bWeighted = False
            End If
            tSettings.sSortField = moIni.LoadData(sSection, PROFILE_VOTING_ITEM_SORTFIELD, sSortDefault)
            tSettings.nTopCharts = moIni.LoadData(sSection, PROFILE_VOTING_ITEM_TOPCHARTS, 10)
            tSettings.nLoopBack = moIni.LoadData(sSection, PROFILE_VOTING_ITEM_LOOPBACK, 15)
            tSettings.nVotingMethod = moIni.LoadData(sSection, PROFILE_VOTING_ITEM_METHOD, CInt(enuGroupVotingMethod.enuMajority))
            tSettings.fPercentage = moIni.LoadData(sSection, PROFILE_VOTING_ITEM_PERCENT, 0.4F)
            tSettings.bAnalyzeAll = moIni.LoadData(sSection, PROFILE_VOTING_ITEM_ANALYZEALL, False)
            tSettings.bUseNewAndReinforced = moIni.LoadData(sSection, PROFILE_VOTING_ITEM_USENEW, True)

            tSettings.bWeightedVoting = moIni.LoadData(sSection, PROFILE_VOTING_WEIGHTED, bWeighted)

            tSettings.bPlotGroupChart = moIni.LoadData(sSection, PROFILE_ITEM_PLOTGROUPCHART, True)
            tSettings.bFastPlotting = moIni.LoadData(sSection, PROFILE_ITEM_FASTPLOT, False)
            tSettings.bPlotMainSymbolOnly = moIni.LoadData(sSection, PROFILE_ITEM_PLOTMAINSYMBOLONLY, True)
            tSettings.bRunStrategiesOnGroupSymbols = moIni.LoadData(sSection, PROFILE_ITEM_RUNSTRATEGIESONGROUPS, bUseMeasure)
            tSettings.nCorrelationPeriods = moIni.LoadData(sSection, "CorrelationPeriods", 250)
            tSettings.nCorrelationEMAPeriods = moIni.LoadData(sSection, "CorrelationEMAPeriods", 14)
            tSettings.nCorrelationSecantPeriods = moIni.LoadData(sSection, "CorrelationSecantPeriods", 5)
            tSettings.nBetaCorrelationPeriods = moIni.LoadData(sSection, "BetaCorrelationPeriods", 21)
            tSettings.nRelativeStrengthPeriods = moIni.LoadData(sSection, "RelativeStrengthPeriods", 7)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub
End Class
