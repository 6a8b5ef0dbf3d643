' Exposes a profile's backtest, analysis and charting options, some cached in mtSettings or member
' fields and some read from the profile ini (moIni) or the global profile ini (goProfileIni) on
' every call. Setters that keep a cached copy write the ini first and then the field, so the
' stored and in-memory values match unless the write throws. Getters catch errors that
' FilterNativeException accepts, log them with the native info that the filter collects, and do
' not rethrow, so such a getter returns its type's default (False, 0 or an empty date). Initialize
' must run before the cached values mean anything: it opens moIni, resolves profile type and mode,
' loads the settings groups and marks the profile initialized. UniqueProfileShortName derives a
' short upper-case name that no loaded profile uses yet.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Data.OleDb
Imports EldeLin.modOSDecimal

Imports dao

Imports EldeLin
Partial Public Class CProfile

    Implements System.IDisposable
    Implements EldeLin.IWorld

    ''' <summary>
    ''' Backtest end date as cached in mtSettings; nothing is read from the ini here.
    ''' </summary>
    Public ReadOnly Property BTEndDate() As Date
        Get
            Const cSource As String = "CProfile.BTEndDate#Get"
            Dim sNativeInfo As String = String.Empty
            Try

                BTEndDate = mtSettings.dBTEndDate

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Longest span in days that one bar of the backtest update periodicity can cover, or the
    ''' compression value when bars are not day-based.
    ''' </summary>
    Public ReadOnly Property BTMaxPeriodLength() As Integer

        Get
            Const cSource As String = "CProfile.BTMaxPeriodLength#Get"
            Dim sNativeInfo As String = String.Empty
            Try

                ' Non-time-based periodicities are handled first, so the Select below only has to
                ' map the calendar periods and minute bars.
                If CPeriod.IsNonTimeBased(mnUpdatePeriodicity) Then
                    BTMaxPeriodLength = mnUpdateCompression
                Else

                    Select Case mnUpdatePeriodicity
                        Case enuPeriodicity.enuPeriodDaily : BTMaxPeriodLength = 1
                        Case enuPeriodicity.enuPeriodWeekly : BTMaxPeriodLength = 7
                        ' Day counts are upper bounds: 31 is the longest month, 92 the longest
                        ' quarter (for example July to September, 31+31+30), and 366 a leap year.
                        Case enuPeriodicity.enuPeriodMonthly : BTMaxPeriodLength = 31
                        Case enuPeriodicity.enuPeriodQuarterly : BTMaxPeriodLength = 92
                        Case enuPeriodicity.enuPeriodYearly : BTMaxPeriodLength = 366
                        ' Minute bars return mnUpdateCompression, the same value the
                        ' non-time-based branch uses.
                        Case enuPeriodicity.enuPeriodMinutes : BTMaxPeriodLength = mnUpdateCompression
                        Case Else
                            ' The raised error is inside the Try, so it goes through the same
                            ' filter and logging as any other failure; if it is swallowed, the
                            ' getter returns 0.
                            Err.Raise(vbObjectError, , "Invalid backtest update periodicity " & CStr(mnUpdatePeriodicity))
                    End Select

                End If

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get

    End Property

    ''' <summary>
    ''' Forward-test length, read from the cached nLenFT in mtSettings.
    ''' </summary>
    Public ReadOnly Property FTLength() As Integer

        Get
            Const cSource As String = "CProfile.FTLength#Get"
            Dim sNativeInfo As String = String.Empty
            Try

                FTLength = mtSettings.nLenFT

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get

    End Property

    ''' <summary>
    ''' Floating backtest flag, read from the cached mtSettings.
    ''' </summary>
    Public ReadOnly Property FloatingBTPeriod() As Boolean
        Get
            Const cSource As String = "CProfile.FloatingBacktest#Get"
            Dim sNativeInfo As String = String.Empty
            Try

                FloatingBTPeriod = mtSettings.bFloatingBacktest

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get

    End Property

    ''' <summary>
    ''' Reads the flag from the global profile ini rather than this profile's moIni, and reports
    ''' False whenever group trading is off globally, whatever value is stored.
    ''' </summary>
    Public Property AnalyzeGroupComponents() As Boolean
        Get
            Const cSource As String = "CProfile.AnalyzeGroupComponents#Get"
            Dim sNativeInfo As String = String.Empty
            Try
                If Not goGlobals.GroupTrader Then
                    AnalyzeGroupComponents = False
                Else
                    ' GroupTrader is known to be True here, so a missing key defaults to True.
                    AnalyzeGroupComponents = goProfileIni.LoadData(INI_SECT_TASK_LIST, "AnalyzeGroups", goGlobals.GroupTrader)
                End If
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get

        Set(ByVal bValue As Boolean)
            Const cSource As String = "CProfile.AnalyzeGroupComponents#Set"
            goProfileIni.SaveData(INI_SECT_TASK_LIST, "AnalyzeGroups", bValue)
        End Set
    End Property

    ''' <summary>
    ''' Read from this profile's ini on every get with default True; nothing is cached, so a Set is
    ''' visible on the next Get.
    ''' </summary>
    Public Property RunPortfolioSimulation() As Boolean
        Get
            Const cSource As String = "CProfile.RunPortfolioSimulation#Get"
            Dim sNativeInfo As String = String.Empty
            Try
                RunPortfolioSimulation = moIni.LoadData(INI_SECT_TASK_LIST, "RunPortfolioSimulation", True)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get

        Set(ByVal bValue As Boolean)
            Const cSource As String = "CProfile.RunPortfolioSimulation#Set"
            moIni.SaveData(INI_SECT_TASK_LIST, "RunPortfolioSimulation", bValue)
        End Set
    End Property

    ''' <summary>
    ''' bETF selects the ETF trader section or the group trader section; both use the same item key
    ''' and default to True.
    ''' </summary>
    Public ReadOnly Property PlotGroupChart(ByVal bETF As Boolean) As Boolean
        Get
            Const cSource As String = "CProfile.PlotGroupChart#Get"
            Dim sNativeInfo As String = String.Empty
            Try

                If bETF Then
                    PlotGroupChart = moIni.LoadData(PROFILE_SECT_ETFTRADER, PROFILE_ITEM_PLOTGROUPCHART, True)
                Else
                    PlotGroupChart = moIni.LoadData(PROFILE_SECT_GROUPTRADER, PROFILE_ITEM_PLOTGROUPCHART, True)
                End If
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get

    End Property

    ''' <summary>
    ''' Same section choice as PlotGroupChart, but the default is False for both sections.
    ''' </summary>
    Public ReadOnly Property FastGroupCharts(ByVal bETF As Boolean) As Boolean
        Get
            Const cSource As String = "CProfile.FastGroupCharts#Get"
            Dim sNativeInfo As String = String.Empty
            Try
                If bETF Then
                    FastGroupCharts = moIni.LoadData(PROFILE_SECT_ETFTRADER, PROFILE_ITEM_FASTPLOT, False)
                Else
                    FastGroupCharts = moIni.LoadData(PROFILE_SECT_GROUPTRADER, PROFILE_ITEM_FASTPLOT, False)
                End If
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get

    End Property

    ''' <summary>
    ''' Section chosen by bETF; a missing key yields True in either section.
    ''' </summary>
    Public ReadOnly Property PlotMainSymbolOnly(ByVal bETF As Boolean) As Boolean
        Get
            Const cSource As String = "CProfile.PlotMainSymbolOnly#Get"
            Dim sNativeInfo As String = String.Empty
            Try

                If bETF Then
                    PlotMainSymbolOnly = moIni.LoadData(PROFILE_SECT_ETFTRADER, PROFILE_ITEM_PLOTMAINSYMBOLONLY, True)
                Else
                    PlotMainSymbolOnly = moIni.LoadData(PROFILE_SECT_GROUPTRADER, PROFILE_ITEM_PLOTMAINSYMBOLONLY, True)
                End If
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get

    End Property

    ''' <summary>
    ''' Unlike the other section-switched options, the defaults differ: True under the ETF section
    ''' and False under the group trader section.
    ''' </summary>
    Public ReadOnly Property RunStrategiesOnGroups(ByVal bETF As Boolean) As Boolean
        Get
            Const cSource As String = "CProfile.RunStrategiesOnGroups#Get"
            Dim sNativeInfo As String = String.Empty
            Try
                If bETF Then
                    RunStrategiesOnGroups = moIni.LoadData(PROFILE_SECT_ETFTRADER, PROFILE_ITEM_RUNSTRATEGIESONGROUPS, True)
                Else
                    RunStrategiesOnGroups = moIni.LoadData(PROFILE_SECT_GROUPTRADER, PROFILE_ITEM_RUNSTRATEGIESONGROUPS, False)
                End If
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get

    End Property

    ''' <summary>
    ''' Stored in the global section of this profile's ini; "Main" is returned when no page has been
    ''' saved.
    ''' </summary>
    Public Property ChartBookPage() As String
        Get
            Const cSource As String = "CProfile.ChartBookPage#Get"
            Dim sNativeInfo As String = String.Empty
            Try
                ChartBookPage = moIni.LoadData(PROFILE_SECT_GLOBAL, PROFILE_ITEM_CHARTBOOKPAGE, "Main")

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get

        Set(ByVal sPage As String)
            Const cSource As String = "CProfile.ChartBookPage#Set"

            moIni.SaveData(PROFILE_SECT_GLOBAL, PROFILE_ITEM_CHARTBOOKPAGE, sPage)

        End Set

    End Property

    ''' <summary>
    ''' The getter uses the cached mtSettings flag, so a value written to the ini by other means is
    ''' not seen until mtSettings is reloaded.
    ''' </summary>
    Public Property FixedMarketDate() As Boolean
        Get
            Const cSource As String = "CProfile.FixedMarketDate#Get"
            Dim sNativeInfo As String = String.Empty
            Try

                FixedMarketDate = mtSettings.bFixedMarketDate

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal bFixedMarketDate As Boolean)
            Const cSource As String = "CProfile.FixedMarketDate#Set"

            ' The ini is written before the cache; if SaveData throws, the cached flag keeps its
            ' old value.
            moIni.SaveData("Time Periods", "FixedMarketDate", bFixedMarketDate)
            mtSettings.bFixedMarketDate = bFixedMarketDate

        End Set
    End Property

    ''' <summary>
    ''' With FixedMarketDate off, the getter returns Now, which includes the current time of day,
    ''' not just the date.
    ''' </summary>
    Public Property MarketDate() As Date
        Get
            Const cSource As String = "CProfile.MarketDate#Get"
            Dim sNativeInfo As String = String.Empty
            Try

                If mtSettings.bFixedMarketDate Then
                    MarketDate = mtSettings.dMarketDate
                Else
                    MarketDate = Now
                End If
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get
        Set(ByVal dMarketDate As Date)
            Const cSource As String = "CProfile.MarketDate#Set"

            ' Setting the date does not switch FixedMarketDate on; the stored date is ignored by
            ' the getter until that flag is True.
            moIni.SaveData("Time Periods", "MarketDate", dMarketDate)
            mtSettings.dMarketDate = dMarketDate

        End Set
    End Property

    ''' <summary>
    ''' Cached in mbAnalyzeFormingBars; the setter writes the Analysis section first and then the
    ''' field.
    ''' </summary>
    Public Property AnalyzeFormingBars() As Boolean
        Get
            Const cSource As String = "CProfile.AnalyzeFormingBars#Get"
            Dim sNativeInfo As String = String.Empty
            Try
                AnalyzeFormingBars = mbAnalyzeFormingBars
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal bAnalyze As Boolean)
            Const cSource As String = "CProfile.AnalyzeFormingBars#Set"

            moIni.SaveData("Analysis", "AnalyzeFormingBars", bAnalyze)
            mbAnalyzeFormingBars = bAnalyze

        End Set

    End Property

    ''' <summary>
    ''' Same pattern as AnalyzeFormingBars: the getter returns the field and the setter persists to
    ''' the Analysis section before updating it.
    ''' </summary>
    Public Property AnalyzePriorBarCompletion() As Boolean
        Get
            Const cSource As String = "CProfile.AnalyzePriorBarCompletion#Get"
            Dim sNativeInfo As String = String.Empty
            Try
                AnalyzePriorBarCompletion = mbAnalyzePriorBarCompletion
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal bAnalyze As Boolean)
            Const cSource As String = "CProfile.AnalyzePriorBarCompletion#Set"
            moIni.SaveData("Analysis", "AnalyzePriorBarCompletion", bAnalyze)
            mbAnalyzePriorBarCompletion = bAnalyze
        End Set
    End Property

    ''' <summary>
    ''' The setter accepts any integer, including zero or negative values, and stores it unchanged
    ''' in the ini and the field.
    ''' </summary>
    Public Property SecondsPriorBarCompletion() As Integer
        Get
            Const cSource As String = "CProfile.SecondsPriorBarCompletion#Get"
            Dim sNativeInfo As String = String.Empty
            Try
                SecondsPriorBarCompletion = mnSecondsPriorBarCompletion
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal nSeconds As Integer)
            Const cSource As String = "CProfile.SecondsPriorBarCompletion#Set"

            moIni.SaveData("Analysis", "SecondsPriorBarCompletion", nSeconds)
            mnSecondsPriorBarCompletion = nSeconds

        End Set
    End Property

    ''' <summary>
    ''' Cached frequency for forming bars on intraday data; the getter never touches the ini.
    ''' </summary>
    Public Property FormingBarsIntradayFrequency() As Integer
        Get

            Const cSource As String = "CProfile.FormingBarsIntradayFrequency#Get"
            Dim sNativeInfo As String = String.Empty
            Try
                FormingBarsIntradayFrequency = mnFormingBarsIntradayFrequency
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get
        Set(ByVal nFormingBarsIntradayFrequency As Integer)
            Const cSource As String = "CProfile.FormingBarsIntradayFrequency#Set"

            moIni.SaveData("Analysis", "FormingBarsIntradayFrequency", nFormingBarsIntradayFrequency)
            mnFormingBarsIntradayFrequency = nFormingBarsIntradayFrequency

        End Set

    End Property

    ''' <summary>
    ''' Cached frequency for forming bars on end-of-day data, kept in the field and persisted under
    ''' Analysis by the setter.
    ''' </summary>
    Public Property FormingBarsEODFrequency() As Integer
        Get


            Const cSource As String = "CProfile.FormingBarsEODFrequency#Get"
            Dim sNativeInfo As String = String.Empty
            Try
                FormingBarsEODFrequency = mnFormingBarsEODFrequency
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get
        Set(ByVal nFormingBarsEODFrequency As Integer)

            Const cSource As String = "CProfile.FormingBarsEODFrequency#Set"

            moIni.SaveData("Analysis", "FormingBarsEODFrequency", nFormingBarsEODFrequency)
            mnFormingBarsEODFrequency = nFormingBarsEODFrequency

        End Set
    End Property

    ''' <summary>
    ''' Cached flag; the setter persists it under Analysis before updating mbEnableDataForReports.
    ''' </summary>
    Public Property EnableDataForReports() As Boolean
        Get
            Const cSource As String = "CProfile.EnableDataForReports#Get"
            Dim sNativeInfo As String = String.Empty

            Try

                EnableDataForReports = mbEnableDataForReports

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal bEnable As Boolean)

            Const cSource As String = "CProfile.EnableDataForReports#Set"

            moIni.SaveData("Analysis", "EnableDataForReports", bEnable)
            mbEnableDataForReports = bEnable

        End Set
    End Property

    ''' <summary>
    ''' Loads the profile description and settings once per profile; bSetIni only influences whether
    ''' moIni may be created, not whether settings are reloaded.
    ''' </summary>
    Private Sub Initialize(ByVal bSetIni As Boolean)
        Const cSource As String = "CProfile.Initialize"
        Const cUserMessage As String = "An Error has occured accessing profile properties."

        Try
            ' An existing moIni is always kept, even when bSetIni is True; a new one is only
            ' opened on the profile database when none exists.
            If moIni Is Nothing AndAlso (bSetIni Or Not mbInitialized) Then
                moIni = New CIni(msProfileDatabase, "Ini")
            End If
            ' After a successful load, later calls stop here, so changes made directly in the ini
            ' are not picked up.
            If mbInitialized Then Exit Sub

            ' A missing type key is treated as "Stocks"; the match below is case-sensitive, so
            ' "stocks" would fall to Case Else.
            msSymbolType = moIni.LoadData(PROFILE_SECT_DESC, PROFILE_ITEM_TYPE, "Stocks")

            Select Case msSymbolType
                Case "Stocks"
                    mnProfileType = enuProfileType.enuStocks
                    mnSymbolType = enuSymbolType.enuSymbolTypeStock
                Case "Futures"
                    mnProfileType = enuProfileType.enuFutures
                    mnSymbolType = enuSymbolType.enuSymbolTypeFuture
                Case "Funds"
                    mnProfileType = enuProfileType.enuFunds
                    mnSymbolType = enuSymbolType.enuSymbolTypeFund
                ' An unknown type shows a message, clears the name, symbol type and database path,
                ' falls back to stock types and leaves mbInitialized False, so a later call tries
                ' the load again.
                Case Else
                    MsgBox("Invalid profile type", MsgBoxStyle.Critical, "Open Profile")
                    msSymbolType = ""
                    msProfileName = ""
                    msProfileDatabase = ""
                    mnProfileType = enuProfileType.enuStocks
                    mnSymbolType = enuSymbolType.enuSymbolTypeStock
                    Exit Sub
            End Select

            ' The mode is upper-cased before matching, so "rt" or "Rt" both map to RT; unknown
            ' values fall back to EOD, the same as a missing key.
            Select Case UCase(moIni.LoadData(PROFILE_SECT_DESC, PROFILE_ITEM_MODE, "EOD"))
                Case "RT" : mnProfileMode = enuProfileMode.enuRT
                Case "EOD" : mnProfileMode = enuProfileMode.enuEOD
                Case "TEST" : mnProfileMode = enuProfileMode.enuTest
                Case Else : mnProfileMode = enuProfileMode.enuEOD
            End Select

            mbGlobalScope = moIni.LoadData(PROFILE_SECT_DESC, PROFILE_GLOBAL, False)
            msDescription = moIni.LoadData(PROFILE_SECT_DESC, PROFILE_ITEM_DESC, "")
            mbMechanical = moIni.LoadData(PROFILE_SECT_GLOBAL, "Mechanical", True)


            ' The three setting groups load only after type and mode are resolved, and in this
            ' order.
            LoadTestSettings()
            LoadAnalysisSettings()
            LoadNTBPeriodSettings()

            ' Set only when every step above succeeded, so any failure leaves the profile
            ' uninitialized.
            mbInitialized = True
        Catch ex As Exception

            ' On failure, the identifying fields are cleared and the error is rethrown wrapped in
            ' a CException, so callers see it even though the getters swallow theirs.
            msSymbolType = ""
            msProfileName = ""
            msProfileDatabase = ""
            mnProfileType = enuProfileType.enuStocks
            Throw New CException("Profile Initialization Error", ex)

        End Try
    End Sub

    ''' <summary>
    ''' Builds a short name of at most three upper-case characters, unique among loaded profiles,
    ''' appending a digit-like character and recursing on each clash; sChar is the last suffix
    ''' character tried.
    ''' </summary>
    Private Function UniqueProfileShortName(ByVal sName As String, ByVal sChar As String) As String
        Const cSource As String = "CProfile.UniqueProfileShortName"

        Dim sTempName As String
        Dim p As CProfile

        ' Once the suffix character code reaches 57 ('9' in ASCII) or beyond, sName is returned as
        ' given, with no stripping, upper-casing or lookup.
        If Asc(sChar) >= 57 Then
            UniqueProfileShortName = sName
        Else
            ' Quotes and square brackets are removed first; a name made only of those becomes "p".
            sName = sName.Replace("'", "")
            sName = sName.Replace("[", "")
            sName = sName.Replace("]", "")
            If Len(sName) = 0 Then
                sName = "p"
            End If
            ' Example: "Alpha" gives "ALP"; "Ab" stays two characters as "AB".
            If Len(sName) <= 3 Then
                sTempName = UCase(sName)
            Else
                sTempName = UCase(Left(sName, 3))
            End If

            ' Compares against every loaded profile's Shortname; the comparison is case-sensitive,
            ' but both sides are upper-case here.
            For Each p In goGlobals.gcolProfiles.Values
                If sTempName = p.Shortname Then
                    ' The next character after sChar, such as "0" to "1"; Asc plus a Short literal
                    ' yields its code.
                    Dim tmpChar As String = Chr(Asc(sChar) + 1S)
                    If Len(sName) < 3 Then
                        ' Short names grow instead of being cut: with sChar "0", "Ab" clashing on
                        ' "AB" retries as "Ab1", giving "AB1".
                        sTempName = UniqueProfileShortName(sName & tmpChar, tmpChar)
                    Else
                        ' Longer names keep two characters plus the suffix: with sChar "0",
                        ' "Alpha" clashing on "ALP" retries as "Al1", giving "AL1", then "Al2" and
                        ' so on.
                        sTempName = UniqueProfileShortName(Left(sName, 2) & tmpChar, tmpChar)
                    End If
                    ' The recursive call rechecks all profiles itself, so the loop stops at the
                    ' first clash.
                    Exit For
                End If
            Next

            UniqueProfileShortName = sTempName
        End If

    End Function


End Class
