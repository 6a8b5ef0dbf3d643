' Holds application-wide settings and feature flags for a COM-visible class, each exposed as a
' property over a private field. Every getter wraps its read in a Try whose Catch runs only when
' the modOTError.FilterNativeException filter accepts the exception; a caught exception is logged,
' and the getter then ends without a Return, so the caller gets the type's default value. The
' TradeViewFeature getter first blocks on goCheckEntitlementsFinished, so its value depends on
' that wait handle being signaled elsewhere. Three lookup functions map the leading text of a
' data-source name to a one-letter format code, a folder-style name, or an integer ID.
Option Explicit On

Imports System.ComponentModel
Imports Microsoft.Win32
Imports System.Threading
Imports System.Web
Imports System.Runtime.InteropServices
Imports EldeLin

<ComClass("9054E9CE-C16B-4B56-B634-4E1FBE848CB5", "C7E9E52F-CFC4-4AFC-91E5-A387A23B8C88")>
Partial Public Class CGlobals

    'Variables
    'Global Version Numbers and Contants
    Public ReadOnly Property ALL_ANALYZED_LIST_ID() As String
        Get
            ' sSource starts empty and is handed to the exception filter; whatever text it holds
            ' when the Catch body runs is appended to the logged stack trace under the
            ' native-exception heading, so an empty string there means the filter added nothing.
            Dim sSource As String = String.Empty

            Try

                ' Returns a fixed string, so the Catch below cannot be reached in practice; the
                ' three list-ID properties hand out the distinct strings "1", "0" and "2", which
                ' callers can use as keys.
                Return "1"

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
                '*** Log error message.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sSource, False)
            End Try

        End Get
    End Property

    ''' <summary>
    ''' The same fixed-value pattern as ALL_ANALYZED_LIST_ID, with a different constant so the list
    ''' IDs never collide.
    ''' </summary>
    Public ReadOnly Property STATIC_SYMBOLS_LIST_ID() As String
        Get
            Dim sSource As String = String.Empty

            Try

                Return "0"

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
                '*** Log error message.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sSource, False)
            End Try

        End Get
    End Property

    ''' <summary>
    ''' A third fixed list ID; with the two above, it makes up the set of three constant list
    ''' identifiers this class exposes.
    ''' </summary>
    Public ReadOnly Property POSITIONS_LIST_ID() As String
        Get
            Dim sSource As String = String.Empty

            Try

                Return "2"

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
                '*** Log error message.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sSource, False)
            End Try

        End Get
    End Property

    ''' <summary>
    ''' Backing field for Mode; it starts at the enum's zero value until Mode is assigned.
    ''' </summary>
    Private mnMode As enuMode
    Public Property Mode() As enuMode
        Get
            Dim sSource As String = String.Empty

            Try

                Return mnMode

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
                '*** Log error message.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sSource, False)
            End Try

        End Get
        Set(ByVal Value As enuMode)
            ' Setters have no Try and no range check, so any enuMode value, including one outside
            ' the declared members, is stored as given.
            mnMode = Value
        End Set
    End Property

    Private mbOmniVestPublisher As Boolean
    Public Property OmniVestPublisher() As Boolean
        Get
            Dim sSource As String = String.Empty

            Try

                Return mbOmniVestPublisher

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
                '*** Log error message.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sSource, False)
            End Try

        End Get
        Set(ByVal Value As Boolean)
            mbOmniVestPublisher = Value
        End Set
    End Property

    Private mbTradeViewFeature As Boolean
    Public Property TradeViewFeature() As Boolean
        Get
            Dim sSource As String = String.Empty

            Try
                ' WaitOne(30000) blocks the calling thread for up to 30 seconds until
                ' goCheckEntitlementsFinished is signaled; it returns False on timeout. Removing
                ' the wait could let a caller read the flag before the entitlement step has had a
                ' chance to set it.
                If Not goCheckEntitlementsFinished.WaitOne(30000) Then
                    ' A timeout is only logged, not raised, so execution continues to the Return
                    ' below.
                    modOTError.Log("TradeViewFeature: Wait for Check entitlements to finish timeout.")
                End If
                ' After a timeout this returns whatever the field holds at that moment, which is
                ' False unless the setter has already run.
                Return mbTradeViewFeature

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
                '*** Log error message.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sSource, False)
            End Try

        End Get
        Set(ByVal Value As Boolean)
            mbTradeViewFeature = Value
        End Set
    End Property

    Private mbTradeViewPublishTrades As Boolean
    Public Property TradeViewPublishTrades() As Boolean
        Get
            Dim sSource As String = String.Empty

            Try

                Return mbTradeViewPublishTrades

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
                '*** Log error message.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sSource, False)
            End Try

        End Get
        Set(ByVal Value As Boolean)
            mbTradeViewPublishTrades = Value
        End Set
    End Property

    Private mbDalrizaInternal As Boolean
    Public Property DalrizaInternal() As Boolean
        Get
            Dim sSource As String = String.Empty

            Try

                Return mbDalrizaInternal

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
                '*** Log error message.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sSource, False)
            End Try

        End Get
        Set(ByVal Value As Boolean)
            mbDalrizaInternal = Value
        End Set
    End Property
    Private msDataFeedName As String
    ''' <summary>
    ''' Returns Nothing until the setter has been called, because String fields start as Nothing
    ''' rather than an empty string.
    ''' </summary>
    Public Property DataFeedName() As String
        Get
            Dim sSource As String = String.Empty

            Try

                Return msDataFeedName

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
                '*** Log error message.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sSource, False)
            End Try

        End Get
        Set(ByVal Value As String)
            msDataFeedName = Value
        End Set
    End Property

    Private mbRealTimeDataFeed As Boolean
    Public Property RealTimeDataFeed() As Boolean
        Get
            Dim sSource As String = String.Empty

            Try

                Return mbRealTimeDataFeed

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
                '*** Log error message.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sSource, False)
            End Try

        End Get
        Set(ByVal Value As Boolean)
            mbRealTimeDataFeed = Value
        End Set
    End Property

    Private mbOmniDataFeedSelected As Boolean
    Public Property OmniDataFeedSelected() As Boolean
        Get
            Dim sSource As String = String.Empty

            Try

                Return mbOmniDataFeedSelected

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
                '*** Log error message.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sSource, False)
            End Try

        End Get
        Set(ByVal Value As Boolean)
            mbOmniDataFeedSelected = Value
        End Set
    End Property

    Private mbOmniDataDelayedMode As Boolean
    Public Property OmniDataDelayedMode() As Boolean
        Get
            Dim sSource As String = String.Empty

            Try

                Return mbOmniDataDelayedMode

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
                '*** Log error message.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sSource, False)
            End Try

        End Get
        Set(ByVal Value As Boolean)
            mbOmniDataDelayedMode = Value
        End Set
    End Property

    Private mbOmniLanguageEnabled As Boolean
    Public Property OmniLanguageEnabled() As Boolean
        Get
            Dim sSource As String = String.Empty

            Try

                Return mbOmniLanguageEnabled

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
                '*** Log error message.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sSource, False)
            End Try

        End Get
        Set(ByVal Value As Boolean)
            mbOmniLanguageEnabled = Value
        End Set
    End Property

    ''' <summary>
    ''' Picks a one-letter format code by testing prefixes in a fixed order with current-culture,
    ''' case-insensitive comparison; the first match wins. For example, "csv import" fails the first
    ''' five tests, matches "CSV", and returns "V". A Nothing argument raises on the first
    ''' StartsWith call and is handled only if the filter accepts it, in which case the function
    ''' returns Nothing.
    ''' </summary>
    Public Function GetDataSourceFormat(ByVal sDataSource As String) As String
        Dim sSource As String = String.Empty

        Try

            ' Prefix matching means any name that merely begins with "omni" in any letter case,
            ' such as "OMNI-test", is treated as this source.
            If sDataSource.StartsWith("omni", StringComparison.CurrentCultureIgnoreCase) Then
                Return "B"
            ElseIf sDataSource.StartsWith("Metastock", StringComparison.CurrentCultureIgnoreCase) Then
                Return "M"
            ElseIf sDataSource.StartsWith("AIQ", StringComparison.CurrentCultureIgnoreCase) Then
                Return "A"
            ElseIf sDataSource.StartsWith("Worden", StringComparison.CurrentCultureIgnoreCase) Then
                Return "W"
            ElseIf sDataSource.StartsWith("CSI", StringComparison.CurrentCultureIgnoreCase) Then
                Return "C"
            ElseIf sDataSource.StartsWith("CSV", StringComparison.CurrentCultureIgnoreCase) Then
                Return "V"
            Else
                ' An unrecognised name yields an empty string, which differs from the Nothing
                ' returned after a caught exception.
                Return ""
            End If

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            '*** Log error message.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sSource, False)
        End Try

    End Function

    ''' <summary>
    ''' Maps a data-source name to a folder-style name using the same prefix order as
    ''' GetDataSourceFormat, but with fewer branches; two prefixes that get a format letter there
    ''' have no branch here and fall through to the empty string.
    ''' </summary>
    Public Function GetDataSourcePath(ByVal sDataSource As String) As String
        Dim sSource As String = String.Empty

        Try

            ' Case-insensitive prefix test, so "OmniData feed" and "omni" both return "OMNIDATA".
            If sDataSource.StartsWith("omni", StringComparison.CurrentCultureIgnoreCase) Then
                Return "OMNIDATA"
            ElseIf sDataSource.StartsWith("AIQ", StringComparison.CurrentCultureIgnoreCase) Then
                Return "AIQ 32"
            ElseIf sDataSource.StartsWith("Worden", StringComparison.CurrentCultureIgnoreCase) Then
                Return "TC2000 V4"
            ElseIf sDataSource.StartsWith("CSV", StringComparison.CurrentCultureIgnoreCase) Then
                Return "CSV"
            Else
                ' Empty string for any name without a listed prefix; callers building a path from
                ' this should expect it.
                Return ""
            End If

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            '*** Log error message.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sSource, False)
        End Try

    End Function

    ''' <summary>
    ''' Returns a numeric ID for the same four prefixes that GetDataSourcePath handles; for example
    ''' "csv" matches the last test and returns 1003.
    ''' </summary>
    Public Function GetDataSourceID(ByVal sDataSource As String) As Integer
        Dim sSource As String = String.Empty

        Try

            If sDataSource.StartsWith("omni", StringComparison.CurrentCultureIgnoreCase) Then
                Return 1010
            ElseIf sDataSource.StartsWith("AIQ", StringComparison.CurrentCultureIgnoreCase) Then
                Return 1002
            ElseIf sDataSource.StartsWith("Worden", StringComparison.CurrentCultureIgnoreCase) Then
                Return 1001
            ElseIf sDataSource.StartsWith("CSV", StringComparison.CurrentCultureIgnoreCase) Then
                Return 1003
            Else
                ' Unknown names return 0, and a caught exception also ends the function with the
                ' Integer default 0, so callers cannot tell the two cases apart from the result.
                Return 0
            End If

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            '*** Log error message.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sSource, False)
        End Try

    End Function

    Private mnLimitBarsDaily As Integer
    ''' <summary>
    ''' Integer setting with no bounds check; zero or negative values are stored unchanged.
    ''' </summary>
    Public Property LimitBarsDaily() As Integer
        Get
            Dim sSource As String = String.Empty

            Try

                Return mnLimitBarsDaily

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
                '*** Log error message.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sSource, False)
            End Try

        End Get
        Set(ByVal Value As Integer)
            mnLimitBarsDaily = Value
        End Set
    End Property

    Private mnChartSpeed As enuChartSpeed
    ''' <summary>
    ''' Getter for the chart speed enum; like Mode, the setter accepts any value of the enum type
    ''' without checking it.
    ''' </summary>
    Public Property ChartSpeed() As enuChartSpeed
        Get
            Dim sSource As String = String.Empty

            Try

                Return mnChartSpeed

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
                '*** Log error message.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sSource, False)
            End Try

        End Get
        Set(ByVal Value As enuChartSpeed)
            mnChartSpeed = Value
        End Set
    End Property

    Private mbLabModeBegin As Boolean
    Public Property LabModeBegin() As Boolean
        Get
            Dim sSource As String = String.Empty

            Try

                Return mbLabModeBegin

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
                '*** Log error message.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sSource, False)
            End Try

        End Get
        Set(ByVal Value As Boolean)
            mbLabModeBegin = Value
        End Set
    End Property

    Private mbEazyViewEnabled As Boolean
    Public Property EazyViewEnabled() As Boolean
        Get
            Dim sSource As String = String.Empty

            Try

                Return mbEazyViewEnabled

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
                '*** Log error message.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sSource, False)
            End Try

        End Get
        Set(ByVal Value As Boolean)
            mbEazyViewEnabled = Value
        End Set
    End Property

    Private mbSetupColumnPresent As Boolean
    Public Property SetupColumnPresent() As Boolean
        Get
            Dim sSource As String = String.Empty

            Try

                Return mbSetupColumnPresent

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
                '*** Log error message.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sSource, False)
            End Try

        End Get
        Set(ByVal Value As Boolean)
            mbSetupColumnPresent = Value
        End Set
    End Property

    Private mbLeadingIndiColumnPresent As Boolean
    ''' <summary>
    ''' The public name differs from the field name, so a search for the property name will not find
    ''' its storage.
    ''' </summary>
    Public Property LeadingIndicatorColumnPresent() As Boolean
        Get
            Dim sSource As String = String.Empty

            Try

                Return mbLeadingIndiColumnPresent

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
                '*** Log error message.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sSource, False)
            End Try

        End Get
        Set(ByVal Value As Boolean)
            mbLeadingIndiColumnPresent = Value
        End Set
    End Property

    Private mbAllSessions As Boolean
    Public Property AllSessions() As Boolean
        Get
            Dim sSource As String = String.Empty

            Try

                Return mbAllSessions

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
                '*** Log error message.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sSource, False)
            End Try

        End Get
        Set(ByVal Value As Boolean)
            mbAllSessions = Value
        End Set
    End Property

    ''' <summary>
    ''' This property is backed by mbOmniDataSplitsAdjustment, which is declared further down; VB
    ''' allows a member to use a field declared later in the same class.
    ''' </summary>
    Public Property OmniDataSplitAdjustment() As Boolean
        Get
            Dim sSource As String = String.Empty

            Try

                Return mbOmniDataSplitsAdjustment

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
                '*** Log error message.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sSource, False)
            End Try

        End Get
        Set(ByVal Value As Boolean)
            ' Writes the same field the getter reads; the field's name has "Splits" where the
            ' property has "Split".
            mbOmniDataSplitsAdjustment = Value
        End Set
    End Property

    ''' <summary>
    ''' These date fields start as Date.MinValue, the VB default, until they are assigned.
    ''' </summary>
    Private mdGameMarketDate As Date
    Private mdLabMarketDate As Date
    Private mbServerGameMode As Boolean
    Private mbGameModeShowSymbols As Boolean
    Private mbGameModeShowGroups As Boolean

    Private msConfigDatabase As String

    Private mbGroupTrader As Boolean

    ''' <summary>
    ''' Shared configuration helper; it is Nothing until assigned.
    ''' </summary>
    Private moIni As CIni

    ''' <summary>
    ''' Three DAO database handles held for the lifetime of this object; each stays Nothing until it
    ''' is opened and assigned.
    ''' </summary>
    Private mdbProfile As dao.Database
    Private mdbConfig As dao.Database
    Private mdbSymbols As dao.Database

    Private msSymbolDir As String

    Private mbExitStarted As Boolean

    Private mnGraphMode As enuPCDGraphMode

    Private msChartTemplate As String

    ''' <summary>
    ''' Module references are held only through interfaces, so any implementation of these
    ''' interfaces can be plugged in.
    ''' </summary>
    Private moSeasonality As ISeasonalityModuleBase
    Private moMoneyZone As IMoneyZoneModuleBase

    ''' <summary>
    ''' A SortedList keeps its entries ordered by key, and adding a key that is already present
    ''' raises an exception.
    ''' </summary>
    Private mcolProfiles As Collections.SortedList

    Private moPairTrader As IPairTraderModuleBase

    Private mbLabShowPatterns As Boolean
    Private mbLabmodeDump As Boolean

    Private mdLabModeStartDate As Date
    Private mdLabModeEndDataDate As Date

    Private mbLabModePatternStats As Boolean

    Private mbLanraFen As Boolean
    Private mbOnDemand As Boolean

    Private mnMainPeriodicity As enuPeriodicity
    Private mnMainCompression As Short

    Private mbGeometryServer As Boolean
    Private mbBatchDownload As Boolean

    Private mbDownloadFLSymbolsOnly As Boolean
    Private mbOmniDataBatchDownloadFLSymbolsOnly As Boolean

    Private moLoadSave As INSLoadSave
    Private moLSNSData As INSLoadSave
    Private moLSCSVData As INSLoadSave
    Private mbTraceData As Boolean
    Private mbBypassDataFilter As Boolean

    Private mbDebugStats As Boolean
    Private mbQAMode As Boolean

    ''' <summary>
    ''' Timing statistics come in pairs: an Integer count of runs and a Double running total of
    ''' elapsed time, so an average for any pair is the total divided by the count, which must be
    ''' guarded when the count is zero.
    ''' </summary>
    Private mnNumRunsSignals As Integer
    Private mdTotalTimeSignals As Double

    Private mnNumRunsPatterns As Integer
    Private mdTotalTimePatterns As Double

    Private mnNumUpdatesFL As Integer
    Private mdTotalTimeUpdateFL As Double

    Private mnNumUpdatesPS As Integer
    Private mdTotalTimeUpdatePS As Double

    Private mnNumAnalysis As Integer
    Private mdTotalTimeAnalysis As Double

    ''' <summary>
    ''' A TimeSpan field that starts at TimeSpan.Zero until assigned.
    ''' </summary>
    Private mTStatisticsResetTime As TimeSpan
    Private mbSWLiveInstalled As Boolean
    Private msSWLivePath As String

    Private moUtility As CUtility

    Private mnBadTicksFilter As enuBadTicksFilter
    ''' <summary>
    ''' Backing store for the public OmniDataSplitAdjustment property above; the dividends and
    ''' distributions flags beside it have no property in this class.
    ''' </summary>
    Private mbOmniDataSplitsAdjustment As Boolean
    Private mbOmniDataDividendsAdjustment As Boolean
    Private mbOmniDataDistributionsAdjustment As Boolean
    '*** NOVA PARAMETERS
    Private mnOptionChainUpdateInterval As Integer
    Private mbOptionChainStayOnTop As Boolean
    Private mbOptionChainLockSymbol As Boolean
    Private mbZacksGroupData As Boolean
    Private mnModelingDataUpdate As enuModelingDataUpdate
    Private mnOptionsSimData As enuOptionsSimData

    ''' <summary>
    ''' Three separate price-choice settings share the enuNTBCalcPrice type, so each bar type can be
    ''' set on its own.
    ''' </summary>
    Private mnRenkoCalculationPrice As enuNTBCalcPrice
    Private mnPFCalculationPrice As enuNTBCalcPrice
    Private mnRangeBarCalculationPrice As enuNTBCalcPrice

    Private mnOmniScanFilterTradingDays As Integer

    Private mbShowOmniVestAccounts As Boolean
    Private mbDownloadSubscriptionsAuto As Boolean
    Private mbSyncCysaTroLists As Boolean

    ''' <summary>
    ''' Integer field that starts at 0 until assigned.
    ''' </summary>
    Private mnKeepMSSymbolsSeconds As Integer
    Private mbKeepMSSymbolsInFL As Boolean

    Private mbUser1MinBarsForTickData As Boolean

    Private mbAnalysisOnFormingBarsInterval_Intraday As Boolean
    Private mbAnalysisOnFormingBarsInterval_Daily As Boolean
    Private mbAnalysisPriorBarCompletionSeconds As Boolean

    Private mbDontSendOrdersPositionsToOmniVest As Boolean

    Private mbEnableServerSignals As Boolean
    Private mbShowServerVoteLineInCharts As Boolean

    ''' <summary>
    ''' Two pairs of dictionaries map names in opposite directions; an entry added to one side
    ''' without its mirror would leave the reverse lookup out of step. Generic.Dictionary raises on
    ''' a duplicate key passed to Add and on a missing key read through the indexer.
    ''' </summary>
    Private mcolSymbolToDisplaySymbol As Generic.Dictionary(Of String, String)
    Private mcolDisplaySymbolToSymbol As Generic.Dictionary(Of String, String)
    Private mcolGroupToDisplayGroup As Generic.Dictionary(Of String, String)
    Private mcolDisplayGroupToGroup As Generic.Dictionary(Of String, String)

    ''' <summary>
    ''' Entitlement flags default to False, so each one reads as not entitled until it is explicitly
    ''' set.
    ''' </summary>
    Private mbEntitledForOptions As Boolean
    Private mbEntitledForOptionsHistory As Boolean
    Private mbEntitledForOmniDataDelayed As Boolean
    Private mbDalrizaClubMember As Boolean
    Private mbEntitledForStrategyUpload As Boolean
    Private mbEntitledForOmniFundsPro As Boolean

    Private msDalrizaId As String
    Private msDalrizaPassword As String
    ''' <summary>
    ''' Integer field that starts at 0 until assigned.
    ''' </summary>
    Private mnCustNum As Integer

    Private mbDrawingChart As Boolean

    'Q144470 - Next Merge - Retrieve Data Via Web Service
    Private mdEarningsPostDate As Date

    Private mbDownloadPremiumSubscriptions As Boolean
    Private mbDownloadCurrentFundamentals As Boolean
    Private mbDownloadHistoricalFundamentals As Boolean
    Private mbDownloadOptionsModelingData As Boolean

    Private mbRunAnalysisRegardlessOfNewTick As Boolean

    Private mbEnableAutoTradeLockout As Boolean
    Private mbAutoTradeMode As Boolean
    Private mbAutoTradeTask As Boolean
    Private msAutoTradeMethod As String
    ''' <summary>
    ''' The main window is held as an IWin32Window, which exposes only a window handle and is enough
    ''' to act as an owner for dialogs.
    ''' </summary>
    Private moDotNetMainWindow As Windows.Forms.IWin32Window
    Private moLanbeTro As IOTLanbeTro
    Private moDPManager As IOTDPMgr
    Private mbOTXpress As Boolean
    Private mbDisableTestStops As Boolean
    Private mbAskedForDJAgreement As Boolean

    Private mbDisplayMarketReversals As Boolean
    Private mbLogAIBadInputs As Boolean
    Private mbCrossHairsDisabled As Boolean
    Private mbDataWindowAlwaysOn As Boolean
    ''' <summary>
    ''' Alignment setting stored as an enuTextAlign value; it starts at the enum's zero value until
    ''' assigned.
    ''' </summary>
    Private mnFLNumbersAlignment As enuTextAlign

End Class
