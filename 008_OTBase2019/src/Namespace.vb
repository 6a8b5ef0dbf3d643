Imports System.Runtime.InteropServices

'Interface libraries

<Guid("D5EF94AE-F59E-4300-86E6-C9CD0B03CD49")> _
Public Interface INSTimeZone
    ReadOnly Property Id() As enuNSTimeZone

    Function DateInDaylightRange(ByVal dDate As Date) As Boolean
    ReadOnly Property Bias() As Double
    ReadOnly Property StandardBias() As Double
    ReadOnly Property DaylightBias() As Double
    ReadOnly Property DiffGMT() As Double

    ''' <summary>
    ''' ConvertDateFrom and ConvertDateTo take the other zone as an INSTimeZone object.
    ''' INSTimeZoneMgr takes enuNSTimeZone ids instead.
    ''' </summary>
    Function ConvertDateFrom(ByVal dDate As Date, ByVal oTimeZoneFrom As INSTimeZone, ByVal bUseDST As Boolean) As Date
    Function ConvertDateTo(ByVal dDate As Date, ByVal oTimeZoneTo As INSTimeZone, ByVal bUseDST As Boolean) As Date
End Interface

''' <summary>
''' The GUID is the COM identity of the interface. COM clients built against it also rely on the
''' member order, which fixes the vtable slots. Add members only at the end, and never change a
''' member's signature under the same GUID.
''' </summary>
<GuidAttribute("2B6DDDE4-B431-4C7E-A453-89DE3F389AA5")> _
Public Interface INSTimeZoneMgr

    Property SystemTimeZone() As enuNSTimeZone

    ''' <summary>
    ''' As the default property, oMgr(nTZId) returns the INSTimeZone for that id.
    ''' </summary>
    Default ReadOnly Property TimeZone(ByVal nTZId As enuNSTimeZone) As INSTimeZone


    ''' <summary>
    ''' ConvertDate takes both zone ids. The UTC variants below fix one end, and each has its
    ''' own bUseDST flag.
    ''' </summary>
    Function ConvertDate(ByVal dDate As Date, ByVal nTZFrom As enuNSTimeZone, ByVal nTZTo As enuNSTimeZone, ByVal bUseDST As Boolean) As Date
    Function ConvertDateToUTC(ByVal dTZDate As Date, ByVal nTZFrom As enuNSTimeZone, ByVal bUseDST As Boolean) As Date
    Function ConvertDateFromUTC(ByVal dUTCDate As Date, ByVal nTZTo As enuNSTimeZone, ByVal bUseDST As Boolean) As Date

    Function GetTimeZoneDisplayName(ByVal nTimeZoneId As enuNSTimeZone) As String
End Interface

' COMMENT: we're entering the  global analyze process to customize data to different time zones
' this should be done outside of the main analyze process. Otherwise when a strategy block calls
' analyze for a different symbol our collections could become inaccurate for the duration
' of the analyze call
<Guid("DF202382-50C4-46BF-BBE6-B145DC42EC07")> _
Public Interface INSTradePeriodPC

''' <summary>
''' SetDP takes the concrete COTDPBase rather than an interface, so only that class
''' hierarchy can be supplied. Per the note above, swapping it should happen outside an
''' analyze call, because the properties below answer from it.
''' </summary>
Sub SetDP(ByVal oDP As COTDPBase)

'-------- PROPERTIES

ReadOnly Property Country() As String
ReadOnly Property Symbol() As String
ReadOnly Property Exchange() As String
ReadOnly Property Periodicity() As enuPeriodicity
ReadOnly Property Compression() As Short
ReadOnly Property BasePeriodicity() As enuPeriodicity
ReadOnly Property BaseCompression() As Short
ReadOnly Property Offset() As Integer
ReadOnly Property TickSize() As Double
ReadOnly Property PriceModifier() As Double ' Replaces Item(2)
ReadOnly Property NumSessions() As Short
ReadOnly Property NumDailySessions() As Short
''' <summary>
''' Being the default property, oPC(dWeekDate, nSession) reads a session open. SessionClose
''' takes the same pair, so both must read nSession the same way.
''' </summary>
Default ReadOnly Property SessionOpen(ByVal dWeekDate As Date, ByVal nSession As Short) As Date
ReadOnly Property SessionClose(ByVal dWeekDate As Date, ByVal nSession As Short) As Date
ReadOnly Property SessionNumber(ByVal dDate As Date) As Short
ReadOnly Property AllSessions() As Boolean

' The actual number of bars per year is calculated and saved in the
' symbol initialization code into the Master collection.  Hence, the call
' below can use the more direct, quicker route.
ReadOnly Property NumBarsPerYear() As Integer

ReadOnly Property TimeZone() As enuNSTimeZone


'-------- METHODS

Function MakeTradeDate(ByVal dDate As Date) As Date

''' <summary>
''' The TBO is an Integer; ConvertDateToTBO below goes the other way, from a Date.
''' </summary>
Function ConvertTBOToDate(ByVal lTBO As Integer) As Date

Function ConvertDateToTBO(ByVal dDate As Date) As Integer

Function DateBarsAfter(ByVal dDate As Date, ByVal lNumBars As Integer) As Date

Function PrevTradeDate(ByVal dDate As Date) As Date

    '********************************************************************************************
    ' NextTradeDate
    '********************************************************************************************
    Function NextTradeDate(ByVal dDate As Date) As Date

    '********************************************************************************************
    ' NumTradeBarsBetween
    '********************************************************************************************
    Function NumTradeBarsBetween(ByVal dDate1 As Date, ByVal dDate2 As Date) As Integer


    '********************************************************************************************
    ' ValidateDate
    '
    ' Func returns true if a new date was validated.
    '
    ' NOTE: dDate and dValidDate may be the same date variable.  Careful changes must be made
    ' with any changes that might affect the dDate variable because it will affect the dValidDate
    ' variable at the same time.
    '********************************************************************************************
    Function ValidateDate(ByVal dDate As Date, ByVal nRec As Integer, ByRef dValidDate As Date, ByRef lTBO As Integer) As Boolean

    Function InSession(ByVal dDate As Date) As Boolean

    Function MakeOpenDate(ByVal dDate As Date) As Date

    Function MakeCloseDate(ByVal dDate As Date) As Date

    Function MakeBarOpenDate(ByVal dDate As Date) As Date


    Function MakeBarCloseDate(ByVal dDate As Date) As Date


    Function DateTZLocalToExchange(ByVal dDate As Date, ByVal bUseDST As Boolean) As Date

    Function DateTZExchangeToLocal(ByVal dDate As Date, ByVal bUseDST As Boolean) As Date

    Function IsDuringDST(ByVal dDate As Date) As Boolean


    ''' <summary>
    ''' The Boolean result and the ByRef dAdjustDate are separate outputs; read both.
    ''' </summary>
    Function AdjustDailyDate(ByVal dDate As Date, ByVal bLocalTime As Boolean, ByRef dAdjustDate As Date) As Boolean


    '********************************************************************************************
    ' IsValidDate
    '
    '   This func is a fast way to determine if a date is a probable "true" date
    ' historically.  We do not want to force getting the data until there is a better
    ' reason to go fetch the data internally.
    '
    '********************************************************************************************
    Function IsValidDate(ByVal dDate As Date) As Boolean

    Function IsHoliday(ByVal dDate As Date) As Boolean

    ''' <summary>
    ''' Both bounds come back ByRef and nothing else is returned, so the caller's two variables
    ''' are overwritten.
    ''' </summary>
    Sub GetDateBounds(ByRef pdMinDate As Date, ByRef pdMaxDate As Date)

    Function AdjustDateDST(ByVal dDate As Date, ByVal bReverse As Boolean) As Date

    ReadOnly Property HasOvernightSessions() As Boolean
    ' Since we are no longer tracking the actual trading days of the system symbols, but are, instead,
    ' letting the calling system control the days of the week trading, the user function to access the
    ' week and month holiday stuff has been scrapped.

    Function GetHolidays(ByRef adHolidayStart() As Date, ByRef adHolidayEnd() As Date) As Integer

End Interface

<GuidAttribute("5F365CB8-B854-4AB2-B236-40FE92B03A67")> _
Public Interface INSSymbol

    Sub Initialize(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
                               ByVal nSymbolType As enuSymbolType, ByVal sClient As String)

    Function GetSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sClient As String) As INSSymbol
    ''' <summary>
    ''' INSSymbol does not inherit IDisposable, so a Using block cannot release it. Callers have
    ''' to call Dispose themselves.
    ''' </summary>
    Sub Dispose()

    Sub BeginUpdate()
    Sub EndUpdate()

    '------- symbol info

    ReadOnly Property Symbol() As String
    ReadOnly Property DisplaySymbol() As String
    ReadOnly Property Name() As String
    ReadOnly Property Country() As String
    ReadOnly Property Exchange() As String
    ReadOnly Property MainExchange() As String
    ReadOnly Property ExchangeAll() As String
    ReadOnly Property EarningsDate() As Date
    ReadOnly Property ConsensusEstimate() As Single
    ReadOnly Property BrokerRoute() As String
    ReadOnly Property SymbolType() As enuSymbolType
    ReadOnly Property TickSize() As Double
    ReadOnly Property Commodity() As String
    ReadOnly Property PriceFactor() As Double
    ReadOnly Property LotSize() As Double
    ReadOnly Property Margin() As Double
    ReadOnly Property TypicalPrice() As Single
    ReadOnly Property FirstNoticeDate() As Date
    ReadOnly Property Pip() As Double
    ReadOnly Property Spread() As Double
    ReadOnly Property Leverage() As Double

    ReadOnly Property GlobalCurrencyIndicator() As enuGlobalCurrencyIndicator
    ReadOnly Property CurrencyRate() As Double

    ReadOnly Property InFocusList() As Boolean

    ''' <summary>
    ''' A field is checked by name and enuFieldType together; the typed Get/Set pairs below pick
    ''' the type by method name.
    ''' </summary>
    Function FieldExists(ByVal sField As String, ByVal nType As enuFieldType) As Boolean

    Function GetString(ByVal sField As String) As String
    Sub SetString(ByVal sField As String, ByVal sValue As String)

    ' long and ulong are converted to long.  The ulong is to be phased out.
    Function GetLong(ByVal sField As String) As Integer
    Sub SetLong(ByVal sField As String, ByVal lValue As Integer)

    Function GetDouble(ByVal sField As String) As Double
    Sub SetDouble(ByVal sField As String, ByVal dValue As Double)

    Function GetDate(ByVal sField As String, ByVal bConfirm As Boolean) As Date
    ''' <summary>
    ''' SetDate puts bConfirm before the value, unlike the other setters; keep that argument
    ''' order when calling.
    ''' </summary>
    Sub SetDate(ByVal sField As String, ByVal bConfirm As Boolean, ByVal dValue As Date)

    Function GetBoolean(ByVal sField As String) As Boolean
    Sub SetBoolean(ByVal sField As String, ByVal bValue As Boolean)

    ' Public functions to be used internally only.  Not exposed in the com interface.
    Function SymbolExistsInFL(ByVal sSymbol As String, ByVal bAdd As Boolean) As Boolean

    ''' <summary>
    ''' tDPSymbol is ByRef, so the call writes a tSymbol back to the caller in addition to
    ''' returning the INSSymbol.
    ''' </summary>
    Function GetConfirmSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef tDPSymbol As tSymbol, ByVal bAddd As Boolean, ByVal sClient As String) As INSSymbol

End Interface

<GuidAttribute("C61E2D2B-1DA5-442D-B899-D052817F187F")> _
Public Interface INSPlottable

'----------------------------------------------------------------------------------------------
'	ID
'---------------------------------------------------------------------------------------------
ReadOnly Property LibraryID() As Integer
ReadOnly Property Proprietary() As Boolean
ReadOnly Property Cloud() As Boolean
    ReadOnly Property Heatmap() As Boolean
Property Enabled() As Boolean

ReadOnly Property ShortName() As String
ReadOnly Property Abbreviation() As String
ReadOnly Property Description() As String 'Displayed on tooltips
ReadOnly Property Summary() As String ' Displayed on labels.
ReadOnly Property SignalsBased() As Boolean


'----------------------------------------------------------------------------------------------
'	INPUT PARAMETERS
'---------------------------------------------------------------------------------------------

Property NumParameters() As Integer
ReadOnly Property ParameterType(ByVal nIndex As Integer) As enuParamType
''' <summary>
''' ParameterValue, ParameterValueString and the other Parameter* members all take the same
''' nIndex.
''' </summary>
Property ParameterValue(ByVal nIndex As Integer) As Single
Property ParameterValueString(ByVal nIndex As Integer) As String

ReadOnly Property ParameterFixedValueString(ByVal nIndex As Integer) As String
ReadOnly Property ParameterOptimized(ByVal nIndex As Integer) As Boolean
ReadOnly Property ParameterMinValue(ByVal nIndex As Integer) As Single
ReadOnly Property ParameterMaxValue(ByVal nIndex As Integer) As Single
ReadOnly Property ParameterIncrementValue(ByVal nIndex As Integer) As Single
ReadOnly Property ParameterFixedValue(ByVal nIndex As Integer) As Single

ReadOnly Property ParameterDisplayMin(ByVal nIndex As Integer) As Single
ReadOnly Property ParameterDisplayMax(ByVal nIndex As Integer) As Single
''' <summary>
''' This returns an Integer and fills two ByRef arrays, values and names, which the
''' implementation may resize.
''' </summary>
Function ParameterDisplayEnum(ByVal nIndex As Integer, ByRef anValues() As Integer, ByRef asNames() As String) As Integer


'----------------------------------------------------------------------------------------------
'	HEATMAP PARAMETERS
'
'---------------------------------------------------------------------------------------------

Property HeatmapParameterIndex() As Integer
Property HeatmapParameterMinimum() As Single
Property HeatmapParameterMaximum() As Single
Property HeatmapParameterIncrement() As Single

''' <summary>
''' The heatmap colours are System.Drawing.Color, while INSPlottableSettings keeps line
''' colours as Integer.
''' </summary>
Property HeatmapLowColor() As System.Drawing.Color
Property HeatmapMiddleColor() As System.Drawing.Color
Property HeatmapHighColor() As System.Drawing.Color

Sub MakeHeatmap()
    Sub MakeCloud()

'----------------------------------------------------------------------------------------------
'	PARAMETER METHODS
'---------------------------------------------------------------------------------------------
ReadOnly Property ParameterUsesUnit(ByVal nIndex As Integer) As Boolean

''' <summary>
''' The warm-up bar count is the return value; afMaxParm is ByRef, so the implementation may
''' fill or resize it.
''' </summary>
Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
''' <summary>
''' The verdict is the Boolean; the error text comes back through the ByRef
''' sErrorDescription.
''' </summary>
Function ValidParameters(ByRef sErrorDescription As String) As Boolean


'----------------------------------------------------------------------------------------------
'	LINE AND SYMBOL PROPERTIES
'
'---------------------------------------------------------------------------------------------

ReadOnly Property NumLines() As Integer
ReadOnly Property LineName(ByVal nIndex As Integer) As String
ReadOnly Property LineStyleDefault(ByVal nIndex As Integer) As enuLineStyle
ReadOnly Property LineWidthDefault(ByVal nIndex As Integer) As Short
Property LineStyle(ByVal nIndex As Integer) As enuLineStyle
Property LineWidth(ByVal nIndex As Integer) As Short
ReadOnly Property PlotType() As enuPlotType

ReadOnly Property SupportsHeatmap() As Boolean
Sub SetSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
ReadOnly Property Symbol() As String
ReadOnly Property Country() As String
ReadOnly Property Exchange() As String
ReadOnly Property SymbolType() As enuSymbolType

''' <summary>
''' This is not IComparable.CompareTo, so framework sorting will not pick it up unless a
''' comparer calls it.
''' </summary>
Function CompareTo(ByVal oPlottable As INSPlottable) As Integer


'---------------------------------------------------------------------------------------------
'	ADDITIONAL PROPERTIES
' These properties were provided in IPlottable8
'---------------------------------------------------------------------------------------------
ReadOnly Property ShortNameParam() As String

''' <summary>
''' Parent is typed as the concrete CSystemPlotBase class, so this interface depends on that
''' class.
''' </summary>
Property Parent() As CSystemPlotBase
Property CrosshairValue() As Single

    ''' <summary>
    ''' As with INSSymbol, this Dispose is not IDisposable.Dispose, so it has to be called
    ''' explicitly.
    ''' </summary>
    Sub Dispose()

End Interface


''' <summary>
''' INSPlottableSettings Interface
''' </summary>
''' <remarks>
''' Complete settings are saved from the system object into XML.  All this data is accessed and saved as part of the system settings.</remarks>
<Guid("8F19C88C-65EB-404C-94FA-A79CBAD604F3")> _
Public Interface INSPlottableSettings

    ' public arrays used to save the data into xml from the parent class.
    ReadOnly Property ArrParameterValue() As Single()
    ReadOnly Property ArrParameterValueString() As String()
    ReadOnly Property ParameterValueString(ByVal nIndex As Integer) As String
    ReadOnly Property ArrParameterType() As enuParamType()
    ReadOnly Property ParameterType(ByVal nIndex As Integer) As enuParamType
    ''' <summary>
    ''' Line colours are stored as Integer, not System.Drawing.Color, so the values saved to XML
    ''' are numeric colours.
    ''' </summary>
    ReadOnly Property ArrLineColor() As Integer()
    ReadOnly Property LineColor(ByVal nIndex As Integer) As Integer
    ReadOnly Property ArrLineStyle() As enuLineStyle()
    ReadOnly Property LineStyle(ByVal nIndex As Integer) As enuLineStyle
    ReadOnly Property ArrLineWidth() As Short()
    ReadOnly Property LineWidth(ByVal nIndex As Integer) As Short

End Interface

<Guid("B14D3840-6E2E-4FFA-8A18-C6535D156011")> _
Public Interface INSSDKTesting

    Function TestIndicator(ByVal sProgID As String) As Boolean
    Function TestStop(ByVal sProgID As String) As Boolean
    Function TestSystem(ByVal sProgID As String) As Boolean
    ''' <summary>
    ''' Write-only: the status object can be handed in but not read back through this interface.
    ''' </summary>
    WriteOnly Property StatusObject() As IOTProcessStatus

End Interface

<GuidAttribute("5C54F88A-09AE-4101-B607-1F5C4329FD58")> _
Public Interface INSStopInfo

    ''' <summary>
    ''' AddStop returns an Integer; the per-stop properties below take an Integer nStop, and
    ''' NumStops gives the count.
    ''' </summary>
    Function AddStop(ByVal oStop As INSPlottable) As Integer
    ReadOnly Property NumStops() As Integer

    ReadOnly Property UsesClose(ByVal nStop As Integer) As Boolean
    ''' <summary>
    ''' This returns the enum nested in INSStops, so both interfaces share one set of values.
    ''' </summary>
    ReadOnly Property EntryCalcOption(ByVal nStop As Integer) As INSStops.enuEntryCalcOptions
    ReadOnly Property Unit(ByVal nStop As Integer) As enuPriceUnit
    ReadOnly Property NumParams(ByVal nStop As Integer) As Integer
    ReadOnly Property ParamValue(ByVal nStop As Integer, ByVal nParam As Integer) As Single

End Interface

<Guid("17A9184F-5D6B-452F-88AF-B498577F7C4D")> _
Public Interface INSStops

    <Guid("74C37EFB-2F95-4697-9416-353D375CFEAD")> _
    Enum enuEntryCalcOptions As Integer
        enuHighLow
        enuClose
        enuEntry
        enuOpen
    End Enum

    ''' <summary>
    ''' TypeExitInfo is a Structure, a value type. CalculateExit takes it ByRef, so its results
    ''' land in the caller's variable; a ByVal copy would drop them.
    ''' </summary>
    <Guid("CEFBBC78-8942-49A2-AC72-4130BEA5A604")> _
    Structure TypeExitInfo

        Dim nExitBar As Integer
        Dim nSigExit As enuStops
        Dim fCurrentLossLevel As Single
        Dim fNextLossLevel As Single
        Dim fCurrentProfitLevel As Single
        Dim fNextProfitLevel As Single
        Dim fThreshold As Single
        Dim bActive As Boolean ' Irrelevant
        Dim nActiveBar As Integer
        Dim bDirection As Boolean

    End Structure

    ReadOnly Property StopLossType() As Boolean

    ''' <summary>
    ''' anLongAdvisor and anShortAdvisor are ByRef Short arrays, so the implementation may
    ''' resize them.
    ''' </summary>
    Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As INSDP, ByVal oIndicators As INSIndicatorLib, ByVal lEntryRec As Integer, _
                                            ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, _
                                            ByRef anLongAdvisor() As Short, ByRef anShortAdvisor() As Short, ByRef tExitInfo As TypeExitInfo)

    Sub Plot(ByVal oDP As INSDP, ByVal oSignals As IOTSignals, ByVal oIndicators As INSIndicatorLib, ByVal oPlot As IOTSystemPlot, _
                    ByRef anLongAdvisor() As Short, ByRef anShortAdvisor() As Short)

    Property UseClosePrice() As Boolean
    Property Unit() As enuPriceUnit
    Property EntryCalcOption() As INSStops.enuEntryCalcOptions

    Property Term() As enuTerm
    ReadOnly Property TermUsed() As Boolean
    ReadOnly Property CalcOptionUsed() As Boolean

    ' Calculates the default fStopLevel for the time period provided (lEntryRec to lEndRec)
    '
    ' If you want to know when you will exit the market at fEntryValue for a specific date use the Entry function.
    ' Use of this function is not optimized for a specific point!
    Sub CalculateParam(ByVal fEntryValue As Single, ByRef fStopLevel As Single, ByVal oDP As INSDP, ByVal oIndicators As INSIndicatorLib, ByVal lEntryRec As Integer, ByVal lEndRec As Integer, ByVal bLong As Boolean)

    ReadOnly Property PriceBased() As Boolean

    ReadOnly Property ActiveOptionUsed() As Boolean
    Property Active() As Boolean

    ReadOnly Property AlwaysBelow() As Boolean
    ReadOnly Property AlwaysAbove() As Boolean

End Interface

''' <summary>Defines a class interface for strategy blocks.</summary>
''' <remarks>
''' Restrictions: All custom settings, like strategy name, should be accessed through this interface or through the
''' INSStrategyBlock8 interface.  In general, strategy block should create or open there own form for the edit
''' function.  Then using a standardized format to save and load its own settings. (see the template project)
''' Comments: The individual settings for the strategy block may be changed within the EditSettings
''' by the individual strategy blocks.  However, any complete sets of settings should only be
''' changed within the stratgey maker.  Thus, they cannot be accessed directly from the strategy
''' block class/interface.  Only the strategymaker objects can access complete setting items.  The
''' complete settings are the properties in the settings collection, not the properties of the strategy
''' block objects.  This is designed to prevent cheating within the class objects.
''' </remarks>
<GuidAttribute("AB81415F-D590-4F78-ACF8-31068F842338")> _
Public Interface INSStrategyBlock

    '------------------------------------------------------------------------------------------
    '
    ' Name
    '
    '------------------------------------------------------------------------------------------
    'NOTES:
    ' Do not allow the user to enter a name (just in case there are two blocks with the same name).
    ' Allow the block to create it's own name from the internal structure of the settings.
    ' This must work even when the strategy block has not been initialized.
    ' This value must be available everywhere in the code (wherever the block is).
    '------------------------------------------------------------------------------------------
    Function Name() As String


    ' UniqueID
    Property UniqueID() As String


    ' Composite reference to system symbol.
    '   --- .Country
    '   --- .Symbol
    '   --- .Exchange
    ReadOnly Property Symbol() As String

    ' Composite reference to system periodicity and compression.
    '   --- .Periodicity
    '   --- .Compression
    ReadOnly Property Timeframe() As Integer
    ReadOnly Property Dirty() As Boolean


    ' Description
    Function Description() As String
    Function LongDescription() As String


    ' Signal / Tracks carries voting info
    ReadOnly Property HasVote() As Boolean


    ' Signals / Tracks collection refers to component systems
    ReadOnly Property HasTracks() As Boolean

    ' Filters section is used by strategy blocks.
    ReadOnly Property HasFilters() As Boolean
    ReadOnly Property AcceptsMultipleConnections() As Boolean
    ReadOnly Property Trainable() As enuAITrain


    ' Settings Date Reference (T_PIC, AI)
    '   .SettingsDate
    ReadOnly Property SettingsDate() As Date


    ''' <summary>
    ''' This is overloaded further down with DAO and OLE DB arguments. Type libraries have no
    ''' overloading, so COM clients see the second LoadSettings under a decorated name.
    ''' </summary>
    Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String)
    Sub SaveSettings(ByVal sPath As String, ByVal bReSave As Boolean) ' bReSave is true then save again again T_PIC and Advisor and signal files.
    ''' <summary>
    ''' delAddBlock is a CStrategyBlockBase delegate handed to the block so it can call back.
    ''' </summary>
    Function EditSettings(ByVal sProfileName As String, ByVal sPath As String, ByVal delAddBlock As CStrategyBlockBase.DelegateAddStrategyMakerBlock) As Boolean

    Sub DeleteSettings(ByVal sPath As String)
    ''' <summary>
    ''' nNumPCs travels with the two ByRef arrays; each index pairs one periodicity with one
    ''' compression.
    ''' </summary>
    Sub SetTimeFrames(ByVal nNumPCs As Short, ByRef anPeriodicity() As enuPeriodicity, ByRef anCompression() As Short)

    ''' <summary>
    ''' oVotedSignals is ByRef, so the block may replace the caller's object rather than only
    ''' fill it. Re-read the variable after the call instead of keeping an earlier reference.
    ''' The ByRef score arrays may likewise be resized by the block.
    ''' </summary>
    Sub Analyze(ByVal oDP As INSDP, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                ByVal bOptimize As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As INSSymbol, ByRef oVotedSignals As INSVotingSignals, _
                ByRef anScoreLong() As Short, ByRef anScoreShort() As Short)


    ' Signals / Analyze
    Sub ClickVote(ByVal nButton As Short, ByVal nShift As Short, ByVal sStrategyID As String, ByVal sBlockId As String, _
                  ByVal oDP As INSDP, ByVal oSignals As INSVotingSignals, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As INSSymbol, _
                  ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lRec As Integer, ByVal sStrategyPath As String) ' sStrategyPath is used when adding filters.

    Sub ClickTrack(ByVal nButton As Short, ByVal nShift As Short, ByVal sUniqueID As String, ByVal oDP As INSDP, _
                                ByVal oSignals As INSVotingSignals, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, _
                                ByRef tSettings As TypeAnalyzeSettings, ByVal sName As String, ByVal nType As enuTrackType)


    '--- Voted System Plot
    Sub Plot(ByVal sUniqueId As String, ByVal sName As String, ByVal oDP As INSDP, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, _
                             ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal oSymbol As INSSymbol, ByVal oSignals As INSVotingSignals, _
                             ByVal oPlot As IOTSystemPlot, ByVal oDisplaySettings As INSDisplaySettings, ByRef tSettings As TypeAnalyzeSettings)


    ''' <summary>
    ''' oStopInfo is a reference passed ByVal, so stops added through AddStop reach the caller's
    ''' object, but the object itself cannot be replaced.
    ''' </summary>
    Sub GetCurrentStops(ByVal sUniqueId As String, ByVal oDP As INSDP, ByVal oSignals As INSVotingSignals, ByRef tSettings As TypeAnalyzeSettings, ByVal oStopInfo As INSStopInfo)




    ''' <summary>
    ''' The parameters come back as the Single() result, while validity is reported separately
    ''' through the ByRef bValidParams.
    ''' </summary>
    Function GetParametersOfRightClickedItem(ByVal sUniqueId As String, ByVal sName As String, ByVal oSignals As INSVotingSignals, _
                                              ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bSystem As Boolean, _
                                              ByRef tSettings As TypeAnalyzeSettings, ByRef bValidParams As Boolean) As Single()

    ' this is needed for AITrain
    Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String, ByVal oDB As DAO.Database, ByVal oADOConn As OleDb.OleDbConnection)

    ReadOnly Property GloballyOptimizable() As enuAITrain


    ''' <summary>
    ''' The Boolean result comes with six ByRef outputs, which are written into the caller's
    ''' variables.
    ''' </summary>
    Function CurrentOrderDetails(ByVal oDP As INSDP, ByVal oSignals As INSVotingSignals, ByVal nPeriodicity As enuPeriodicity, _
                                 ByVal nCompression As Short, ByRef dSignalDate As Date, ByRef dEntryDate As Date, ByRef nAdvisor As Integer, _
                                 ByRef sClosestStop As String, ByRef fClosestStopLevel As Single, ByRef sChartTemplate As String) As Boolean

    ' Retireved from the exit module.
    Function MechanicalExits() As Boolean

    Function NoOptimization() As Boolean
    Function UsesOptions() As Boolean

End Interface


<Guid("DF390604-D957-4849-9D03-35FA06AAD056")> _
Public Interface INSVoteLine

    Function NumVotedSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer

    ''' <summary>
    ''' The Integer result is a count; anSig and anRec are parallel, as are the two score
    ''' arrays.
    ''' </summary>
    Function VotedSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef anSig() As Integer, _
                          ByRef anRec() As Integer, ByRef anLongScore() As Short, ByRef anShortScore() As Short) As Integer

    Function NumOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer

    ''' <summary>
    ''' GetOrders fills COrderStrategy objects and GetOrdersEx fills IOrderStrategy objects.
    ''' Both return an Integer and take the array ByRef, so it can be resized.
    ''' </summary>
    Function GetOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef atOrders() As COrderStrategy) As Integer
    Function GetOrdersEx(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef aoOrders() As IOrderStrategy) As Integer

    Sub VotedStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tStats As TSTATS)

End Interface


<Guid("E6B0D6C9-C4B1-4A12-AA4B-BE2FA1C2A0A1")> _
Public Interface INSVotingSignals


''' <summary>
''' These are read-only here; change them through SetSymbol, SetCountry, SetExchange and
''' SetSymbolType below.
''' </summary>
ReadOnly Property Symbol() As String
ReadOnly Property Country() As String
ReadOnly Property Exchange() As String
ReadOnly Property SymbolType() As enuSymbolType


'------------------------------------------------------------------------
' VotedPassed
'------------------------------------------------------------------------
Property VotedPassed() As Boolean


'------------------------------------------------------------------------
'VOTE METHODS
'------------------------------------------------------------------------
Function NumVotedSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer

Function VotedSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef anSig() As Integer, _
				  ByRef anRec() As Integer, ByRef anLongScore() As Short, ByRef anShortScore() As Short) As Integer

''' <summary>
''' There is no anRec array here; the record window is given by lStartRec and lNumRec
''' instead, unlike VotedSignals.
''' </summary>
Function VotedSignalsRange(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef anSig() As Integer, _
												 ByRef anLongScore() As Short, ByRef anShortScore() As Short) As Integer

Function VotedSignalsSource(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef asSource() As String) As Integer

'------------------------------------------------------------------------
' TRACK METHODS
' These functions add and remove system tracks within a voting signals collection.
' The voting signals are taken from a BlockClass {nPeriodicity, nCompression}, and added as a track.
'------------------------------------------------------------------------
Sub SetVoteLine(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nNumRec As Integer, ByVal lNumSignals As Integer, ByRef anSig() As Integer, _
			 ByRef anRec() As Integer, ByRef anLongScore() As Short, ByRef anShortScore() As Short)


''' <summary>
''' This takes the same arrays and record window as VotedSignalsRange, with no anRec.
''' </summary>
Sub SetVoteLineRange(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef anSig() As Integer, _
											 ByRef anLongScore() As Short, ByRef anShortScore() As Short)

Sub SetVoteLineSource(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lNumSignals As Integer, ByRef asSource() As String)


''' <summary>
''' lNumSignals goes with the parallel anSig and anRec arrays, one signal and one record per
''' index.
''' </summary>
Sub AddSystem(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sSystem As String, ByVal bPassed As Boolean, _
ByVal bForced As Boolean, ByVal lColor As Integer, ByVal lNumSignals As Integer, ByRef anSig() As Integer, ByRef anRec() As Integer)

''' <summary>
''' Unlike AddSystem, this takes a record window and a single anSig array instead of a
''' signal count with parallel anSig and anRec arrays.
''' </summary>
Sub AddSystemRange(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sSystem As String, ByVal bPassed As Boolean, _
								  ByVal bForced As Boolean, ByVal lColor As Integer, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef anSig() As Integer)


'------------------------------------------------------------------------
' TRACK METHODS
'------------------------------------------------------------------------
Function NumTracks(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer


''' <summary>
''' nIndex selects a track within the timeframe given by nPeriodicity and nCompression;
''' NumTracks gives the count for that same timeframe.
''' </summary>
Function TrackSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByRef sSystemName As String, ByRef bPassed As Boolean, ByRef bForced As Boolean, ByRef nSystemPeriodicity As enuPeriodicity, _
				  ByRef nSystemCompression As Short, ByRef anSig() As Integer, ByRef anRec() As Integer, ByRef lColor As Integer) As Integer

Function TrackSignalsRange(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef sSystemName As String, ByRef bPassed As Boolean, ByRef bForced As Boolean,
						ByRef nSystemPeriodicity As enuPeriodicity, ByRef nSystemCompression As Short, ByRef anSig() As Integer, ByRef lColor As Integer) As Integer


Sub UpdateTrackIndex(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sSystem As String, ByVal nIndex As Integer, ByVal bPassed As Boolean, ByVal bForced As Boolean)

Sub ClearTracks(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)


'********************************************************************
' FILTER METHODS
'********************************************************************
Sub SetVotedFilter(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lNumRec As Integer, _
				  ByRef abLong() As Boolean, ByRef abShort() As Boolean)

Function VotedFilter(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef abLong() As Boolean, ByRef abShort() As Boolean) As Integer


Sub AddFilter(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sName As String, ByVal sShortName As String, _
			 ByVal lNumRec As Integer, ByRef abLong() As Boolean, ByRef abShort() As Boolean) ' # of records.

Function NumFilters(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer

Function TrackFilter(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByRef sFilterName As String, ByRef sFilterShortName As String, ByRef abLong() As Boolean, ByRef abShort() As Boolean) As Integer


Sub ClearFilters(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

'specifically to support this function replacement for DoStrategy, not needed else where

Function NumOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer

Function GetOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef atOrders() As COrderStrategy) As Integer
Function GetOrdersEx(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef atOrders() As IOrderStrategy) As Integer
''' <summary>
''' SetOrders takes only COrderStrategy arrays; there is no matching setter for the
''' IOrderStrategy form returned by GetOrdersEx.
''' </summary>
Sub SetOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lNumOrders As Integer, ByRef atOrders() As COrderStrategy)

'Support function to replace COTSystem - DoSaveOrders
Sub SaveOrders(ByVal oDP As INSDP, ByVal sProfileName As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tAnalyzeSettings As TypeAnalyzeSettings)

'------------------------------------------------------------------------
' CalcVotedStatistics
' Generates the vote statistics for the full vote for the specified TF.
'------------------------------------------------------------------------
Sub CalcVotedStatistics(ByVal oDP As INSDP, ByVal nNumBarsPerYear As Integer, ByVal oSymbol As INSSymbol, ByVal oProfitData As IProfitData, ByVal nPeriodicity As enuPeriodicity, _
ByVal nCompression As Short, ByVal lRec As Integer, ByVal lBegBT As Integer, ByVal lLenBT As Integer, ByVal lBegFT As Integer, _
ByVal lLenFT As Integer, ByVal bAllStrategies As Boolean, ByRef tAnalyzeSettings As TypeAnalyzeSettings)

'------------------------------------------------------------------------
' SetVotedStatistics
' Set the vote statistics for the full vote for the specified TF.
'------------------------------------------------------------------------
Sub SetVotedStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tStats As TSTATS)


'********************************************************************
' This function is for entire track only.  Can use index =0 to total
' FULL STATISTICS.
'********************************************************************
Sub CalcTrackStatistics(ByVal oDP As INSDP, ByVal nNumBarsPerYear As Integer, ByVal oSymbol As INSSymbol, ByVal oProfitData As IProfitData, _
ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByVal dBTEndDate As Date, _
ByVal lRec As Integer, ByVal lBegBT As Integer, ByVal lLenBT As Integer, ByVal lBegFT As Integer, ByVal lLenFT As Integer)


'********************************************************************
' This function is for entire track only.  Can use index =0 to total
' FULL STATISTICS.
'********************************************************************
Sub SetTrackStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, _
ByVal dBTEndDate As Date, ByRef tSysStats As TypeSysStats)


Sub VotedStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tStats As TSTATS)

''' <remarks>
''' RemPoint: This is used for display purposes and only used at lRec.  This will only
''' work when bTrack for all - the individual signals without bTrack for all will always be equal
''' to zero.
''' </remarks>
Sub SignalStatistics(ByVal oDP As INSDP, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date, ByVal bAllStrategies As Boolean, ByRef tStats As TSTATS)


Sub TrackStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, _
					ByVal dBTEndDate As Date, ByRef tStats As TypeSysStats)


''' <summary>
''' nToleranceBefore and nToleranceAfter are separate Integers, so the window need not be
''' symmetric.
''' </summary>
Sub ConvertTracks(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oDPFrom As INSDP, ByVal oDPTo As INSDP, ByVal bPreventCheating As Boolean, _
ByVal bSignalsOnly As Boolean, ByVal nToleranceBefore As Integer, ByVal nToleranceAfter As Integer)


'********************************************************************
' New method for filters; includes two filter arrays.
'********************************************************************
Sub ConvertFilters(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oDPFrom As INSDP, ByVal oDPTo As INSDP, ByVal bPreventCheating As Boolean, ByVal bPreviousBar As Boolean) ' = True throughout

''' <summary>
''' tCommissions is ByRef, so the caller's commission settings are passed without a copy and
''' can be written.
''' </summary>
Sub ConvertVoteLine(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oDPFrom As INSDP, ByVal oDPTo As INSDP, _
ByVal oSymbolTo As INSSymbol, ByRef tCommissions As TypeTradeCommissions, ByVal bPreventCheating As Boolean, _
ByVal bSignalsOnly As Boolean, ByVal nToleranceBefore As Integer, ByVal nToleranceAfter As Integer)


ReadOnly Property UniqueId() As String
ReadOnly Property HasVote() As Boolean
ReadOnly Property HasTracks() As Boolean
ReadOnly Property HasFilters() As Boolean
''' <summary>
''' NumChildSignals is read/write, unlike the Has* flags above it.
''' </summary>
Property NumChildSignals() As Integer


''' <summary>
''' This returns a count, and the ByRef array may be resized to hold the aligned
''' collections.
''' </summary>
Function GetAlignedSignals(ByRef aoAlignedSignals() As INSVotingSignals) As Integer

Function GetSignals(ByVal sUniqueId As String) As INSVotingSignals

''' <remarks>Doubt this is safe to use, only returns a strategy node in the tree.
''' filters not handled</remarks>
Function GetStrategySignals(ByVal sUniqueId As String) As INSVotingSignals

''' <summary>
''' The three flags choose independently which parts are copied: tracks, vote and filters.
''' </summary>
Sub CopyTo(ByVal oSignals As INSVotingSignals, ByVal bTracks As Boolean, ByVal bVote As Boolean, _
ByVal bFilters As Boolean)


'this may not be the best method,
'  - as per ne vote logic, any date specified section is overwritten regardless of 
'      if signal dates are contigous(disjoint times are common with asynch calls), we need to work
'      on a better time management solution for signal storage.
'
'  - although a start date and end date have been included in the AddSystem calls that allow this process to overwrite 
'       only the values in the new collection within this range, there are no checks to ensure that
'       only the code making the settings calls is the expected leve of code.  Also these range values are not
'       passed to the exact functions that write the data, vote new signals, so here again we rely on superficial
'       code in the strategy block to make the calls 
'***    Range signals that are not both long and short Tick voted TF windows are OWNED by the strategy block    ***
'***      However we are trusting here that the caller has set the correct window for                         ***
'***     signals that are OWNED by the primary TF of the strategy                                            ***
Sub Merge(ByVal oSignalsSource As INSVotingSignals, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal bOverwriteEntireSection As Boolean)


Sub SetSymbol(ByVal sSymbol As String)

Sub SetCountry(ByVal sCountry As String)

Sub SetExchange(ByVal sExchange As String)

Sub SetSymbolType(ByVal SymbolType As enuSymbolType)

End Interface

<Guid("C56E412F-86C7-4FE9-8E01-9195B78C28F3")> _
Public Interface IOTAnalyzeNotify

    <Guid("6C63BDE0-B93F-426E-82ED-5538107102F2")> _
    Enum enuAnalysisChangedType As Integer
        ''' <summary>
        ''' The values are written out, so each message keeps its number across COM even if the
        ''' members are reordered. Give any new member its own unused value.
        ''' </summary>
        enuAnalysis_SeizePtrUsage = 0
        enuAnalysis_PtrChanged = 1
        enuAnalysis_StatusChanged = 2
    End Enum

    ''' <summary>
    ''' Each notification has a DSS twin with the same signature; keep the pairs in step when
    ''' changing one.
    ''' </summary>
    Sub NotifyVote(ByVal oAnalysis As IAnalyze, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    Sub NotifyVoteDSS(ByVal oAnalysis As IAnalyze, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    Sub NotifyChange(ByVal oAnalysis As IAnalyze, ByVal nMessage As IOTAnalyzeNotify.enuAnalysisChangedType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    Sub NotifyChangeDSS(ByVal oAnalysis As IAnalyze, ByVal nMessage As IOTAnalyzeNotify.enuAnalysisChangedType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    ReadOnly Property Name() As String

End Interface
