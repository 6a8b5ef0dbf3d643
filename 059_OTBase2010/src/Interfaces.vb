' Declares the contracts shared across the charting and strategy code, each interface or nested
' type stamped with a fixed Guid for COM interop. Price series (IOTDP) are built through a manager
' (IOTDPMgr) and draw on trade-period, symbol and time-zone objects for their date and session
' rules. Listeners are told of ticks, bars and analysis changes through the notify interfaces.
' Graphs are drawn and handed mouse input through a graph manager. Strategy blocks write signals,
' tracks, filters and orders into a voting-signals store keyed by periodicity and compression, and
' stop objects fill an exit-info structure.
Option Explicit On 
Imports System.runtime.interopservices


#Region "Interface OT Objects"

#Region "OT Resolution"
''' <summary>
''' Price series for one symbol at one periodicity and compression. Bars are exposed two ways: whole
''' arrays (ArrOpen, ArrClose and so on) and per-record indexed properties, with NumRec as the
''' record count. Because the Guid fixes the interface identity for COM clients, adding, removing or
''' reordering members changes the vtable those clients were built against.
''' </summary>
<Guid("46EFCBB4-361E-47B3-8A00-E44B50767D09")> _
Public Interface IOTDP
    ''' <summary>
    ''' Fixes the series' identity and collaborators in one call: symbol keys, tick size,
    ''' periodicity/compression, a trade-period object for date rules, the owning manager, and COT
    ''' and seasonality data. The read-only identity properties below have no setters, so they can
    ''' only reflect what arrives here or through SetSymbol.
    ''' </summary>
    Sub Initialize(ByVal sSymbol As String, _
                   ByVal sCountry As String, _
                   ByVal sExchange As String, _
                   ByVal nSymbolType As enuSymbolType, _
                   ByVal dTickSize As Double, _
                   ByVal nPeriodicity As enuPeriodicity, _
                   ByVal nCompression As Short, _
                   ByVal oTradePeriod As INSTradePeriodPC, _
                   ByVal oDPMgr As IOTDPMgr, _
                   ByVal oCOTCmdtyData As IOTCOTCommodityData, _
                   ByVal oSeasonalityData As IOTSeasonalityData)
    ReadOnly Property Symbol() As String
    ReadOnly Property Country() As String
    ReadOnly Property Exchange() As String
    ReadOnly Property SymbolType() As enuSymbolType
    ReadOnly Property Periodicity() As enuPeriodicity
    ReadOnly Property Compression() As Short
    ReadOnly Property TickSize() As Double
    ''' <summary>
    ''' InitialSize is the only sizing property with a setter, so a caller can set it before bars
    ''' are added.
    ''' </summary>
    Property InitialSize() As Integer
    ReadOnly Property TradePeriodPC() As INSTradePeriodPC
    ''' <summary>
    ''' NumRec is a separate count from the array lengths, so a caller reading ArrClose should stop
    ''' at NumRec rather than at the array's upper bound.
    ''' </summary>
    ReadOnly Property NumRec() As Integer
    ReadOnly Property ArrOpen() As Single()
    ReadOnly Property ArrHigh() As Single()
    ReadOnly Property ArrLow() As Single()
    ReadOnly Property ArrClose() As Single()
    ReadOnly Property ArrVolume() As Single()
    ReadOnly Property ArrDate() As Date()
    ReadOnly Property ArrTBO() As Integer()
    ReadOnly Property ArrOpenInt() As Single()
    ReadOnly Property [Open](ByVal lRec As Integer) As Single
    ReadOnly Property High(ByVal lRec As Integer) As Single
    ReadOnly Property Low(ByVal lRec As Integer) As Single
    ReadOnly Property [Close](ByVal lRec As Integer) As Single
    ReadOnly Property Volume(ByVal lRec As Integer) As Single
    ReadOnly Property [Date](ByVal lRec As Integer) As Date
    ''' <summary>
    ''' TBO is the only per-record property with a setter. Open, High, Low, Close, Volume, Date and
    ''' OpenInt are written through SetPrice, SetDate, SetPriceArr or AddBar instead.
    ''' </summary>
    Property TBO(ByVal lRec As Integer) As Integer
    ReadOnly Property OpenInt(ByVal lRec As Integer) As Single
    ''' <summary>
    ''' ProfitData is a read/write slot for an IProfitData object attached to this series.
    ''' </summary>
    Property ProfitData() As IProfitData
    ReadOnly Property Dirty() As Boolean
    ''' <summary>
    ''' Both finders map a key back to an Integer record index, which then indexes the per-record
    ''' properties and the Arr* arrays.
    ''' </summary>
    Function FindRecordByDate(ByVal dDate As Date) As Integer
    Function FindRecordByTBO(ByVal lTBO As Integer) As Integer
    ''' <summary>
    ''' These conversions take periodicity and compression explicitly, unlike the INSTradePeriodPC
    ''' versions, which use the trade period's own settings. A series can therefore convert dates
    ''' for a timeframe other than its own.
    ''' </summary>
    Function ConvertDateToTBO(ByVal dDate As Date, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    Function ConvertTBOToDate(ByVal lTBO As Integer, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Date
    ''' <summary>
    ''' The calculation methods manage INSCalculations objects attached to the series and looked up
    ''' by string identifier. bIncludeNative widens RemoveCalculations to the native ones as well.
    ''' </summary>
    Sub RemoveCalculations(ByVal bIncludeNative As Boolean)
    Sub AddCalculation(ByVal oCalculations As INSCalculations)
    Function CalculationExist(ByVal sIdentifier As String) As Boolean
    Function GetCalculation(ByVal sIdentifier As String) As INSCalculations
    Sub RemoveCalculation(ByVal oCalculations As INSCalculations)
    ''' <summary>
    ''' lStartRec lets attached calculations be recomputed from a given record onward rather than
    ''' over the whole series.
    ''' </summary>
    Sub UpdateCalculations(ByVal lStartRec As Integer)
    ''' <summary>
    ''' afParam is passed ByRef as an array, so the callee works on the caller's array itself, not
    ''' on a copy.
    ''' </summary>
    Function GetDPCalculation(ByVal nType As enuDPCalculationType, ByVal nTerm As enuTerm, ByRef afParam() As Single) As INSCalculations
    ''' <summary>
    ''' Copy is overloaded. COM has no overloading, so the type-library export gives the second form
    ''' a decorated name, and late-bound COM callers must use that name.
    ''' </summary>
    Function Copy() As IOTDP
    Function Copy(ByVal nNumRec As Integer) As IOTDP
    ''' <summary>
    ''' Appends one bar, with its date and TBO supplied by the caller. bLastBar tells the series
    ''' whether more bars follow in the same batch.
    ''' </summary>
    Sub AddBar(ByVal dDate As Date, _
                ByVal lTBO As Integer, _
                ByVal fOpen As Single, ByVal fHigh As Single, _
                ByVal fLow As Single, ByVal fClose As Single, _
                ByVal fVolume As Single, ByVal fOpenInt As Single, _
                ByVal bLastBar As Boolean)
    ''' <summary>
    ''' Returns a related series chosen by an enuDPConfirmation type at the given timeframe. GetDPEx
    ''' names the other symbol directly instead.
    ''' </summary>
    Function GetDP(ByVal nType As enuDPConfirmation, _
                    ByVal nPeriodicity As enuPeriodicity, _
                    ByVal nCompression As Short) As IOTDP
    Function GetDPEx(ByVal sSymbol As String, _
            ByVal sCountry As String, _
            ByVal sExchange As String, _
            ByVal nSymbolType As enuSymbolType, _
            ByVal nPeriodicity As enuPeriodicity, _
            ByVal nCompression As Short) As IOTDP
    ''' <summary>
    ''' Loads a whole block of bars at once. lNumRec gives how many entries of the parallel arrays
    ''' are valid, so every array must hold at least that many. SetArrTBO and SetNumRec adjust the
    ''' TBO array and the count separately.
    ''' </summary>
    Sub SetPriceArr(ByVal lNumRec As Integer, ByRef afOpen() As Single, _
                            ByRef afHigh() As Single, ByRef afLow() As Single, _
                            ByRef afClose() As Single, ByRef afVolume() As Single, _
                            ByRef adDate() As Date, ByRef afOpenInt() As Single)
    Sub SetArrTBO(ByRef alTBO() As Integer)
    Sub SetNumRec(ByVal lNumRec As Integer)
    ''' <summary>
    ''' Here lNumRec names the record being written, not a count, despite sharing its name with
    ''' SetPriceArr's count argument.
    ''' </summary>
    Sub SetPrice(ByVal lNumRec As Integer, ByVal fOpen As Single, ByVal fHigh As Single, _
                    ByVal fLow As Single, ByVal fClose As Single, ByVal fVolume As Single, _
                    ByVal fOpenInt As Single)
    Sub SetDate(ByVal lNumRec As Integer, ByRef dDate As Date)
    Function GetSymbolObject() As INSSymbol
    ''' <summary>
    ''' SetSymbol is the one way to change the identity that Initialize fixed.
    ''' </summary>
    Sub SetSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    ''' <summary>
    ''' Returns an Integer for the pivot point of the given type and market date.
    ''' </summary>
    Function GetPivotPointForDate(ByVal dMarketDate As Date, ByVal nPivotPointType As enuPivotPointType) As Integer
End Interface

''' <summary>
''' Creates, shares and releases price series and resolves symbol keys. Every getter returns the
''' same IOTDP contract that the series themselves implement.
''' </summary>
<Guid("EF1BD723-9263-4AE8-ADEA-29C0DD4B4805")> _
Public Interface IOTDPMgr
    ''' <summary>
    ''' tDPSymbol is ByRef, so the callee can write the symbol it settled on back into the caller's
    ''' structure. bUselDP is a flag passed through as its name stands.
    ''' </summary>
    Function GetDPEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef tDPSymbol As tSymbol, _
                        ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bUselDP As Boolean) As IOTDP
    'GetDataReference to Return an OTDP for Read Only Purposes
    Function GetDataReference(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef tDPSymbol As tSymbol, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bUselDP As Boolean, ByRef oRTData As IOTRTData) As IOTDP

    ''' <summary>
    ''' Takes the same IOTRTData type that GetDataReference hands back through its ByRef oRTData,
    ''' which pairs the two calls.
    ''' </summary>
    Sub FreeDataReference(ByVal oRTData As IOTRTData)
    ''' <summary>
    ''' Returns the INSTradePeriodPC for a symbol at one periodicity and compression.
    ''' IOTDP.Initialize takes an object of this type.
    ''' </summary>
    Function GetTradePeriod(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSTradePeriodPC
    ''' <summary>
    ''' Inputs are the series' own symbol keys plus a confirmation type. The four ByRef parameters
    ''' return the confirming symbol's keys in the caller's variables.
    ''' </summary>
    Sub GetConfirmingSymbolOT(ByVal nType As enuDPConfirmation, ByVal sDPSymbol As String, ByVal sDPCountry As String, ByVal sDPExchange As String, ByVal nDPSymbolType As enuSymbolType, ByRef sSymbol As String, ByRef sCountry As String, ByRef sExchange As String, ByRef nSymbolType As enuSymbolType)
    Function GetSymbolObject(ByVal oDP As IOTDP) As INSSymbol
    Function CreateDP(ByVal sSymbol As String, _
                      ByVal sCountry As String, _
                      ByVal sExchange As String, _
                      ByVal nSymbolType As enuSymbolType, _
                      ByVal nPeriodicity As enuPeriodicity, _
                      ByVal nCompression As Short) As IOTDP
    ''' <summary>
    ''' Reads tSymbolToResolve against tRefSymbol and writes the result into tSymbolResolved. The
    ''' Boolean result reports success, so tSymbolResolved should only be read when it is True.
    ''' </summary>
    Function ResolveSymbol(ByRef tSymbolToResolve As tSymbol, ByRef tRefSymbol As tSymbol, ByRef tSymbolResolved As tSymbol) As Boolean
    ''' <summary>
    ''' Tests membership of one fully keyed symbol (symbol, country, exchange, type) in a named
    ''' list.
    ''' </summary>
    Function InList(ByVal sList As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean

End Interface

''' <summary>
''' Read-only descriptive fields for one COT commodity. This type is passed into IOTDP.Initialize.
''' </summary>
<Guid("6DFF2A64-0321-421B-88F7-129158B4C90A")> _
Public Interface IOTCOTCommodityData
    ReadOnly Property Commodity() As String
    ReadOnly Property Exchange() As String
    ReadOnly Property Description() As String
End Interface
#End Region

#Region "Notification"
''' <summary>
''' Listener for real-time data. Each callback receives the IOTRTData that changed, so one listener
''' can watch several sources. NotifyBars adds the timeframe and how many bars arrived, and
''' NotifyChange carries an enuDataChangedType message.
''' </summary>
<Guid("0015627D-1DE8-4003-8EF0-1E0F41D2D913")> _
    Public Interface IOTDataNotify
    Sub NotifyTick(ByVal oRTData As IOTRTData, ByVal bTrade As Boolean, ByVal bLastTick As Boolean)
    Sub NotifyBars(ByVal oRTData As IOTRTData, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nNumBars As Integer)
    Sub NotifyChange(ByVal oRTData As IOTRTData, ByVal nMessage As enuDataChangedType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    ReadOnly Property Name() As String
    ''' <summary>
    ''' IsChart lets the notifier tell chart listeners from other listeners.
    ''' </summary>
    ReadOnly Property IsChart() As Boolean
End Interface

#End Region

#Region "IOTGraphManager"
''' <summary>
''' Owns the graphs on a picture and routes input to them. Its mouse and key entry points take only
''' the point, while IOTGraph's versions also take the drawing region, so the manager supplies the
''' region when forwarding. Each Boolean result reports whether the event was handled.
''' </summary>
<Guid("406A5E24-C712-450F-85E9-DE2237BDD6B4")> _
Public Interface IOTGraphManager
    Sub AddGraph(ByVal oGraph As IOTGraph, ByVal nChartZone As enuPCDChartZone)
    ''' <summary>
    ''' DeleteGraph takes its argument ByRef as Object, so the callee can change the caller's
    ''' variable. Any graph can be passed without a cast.
    ''' </summary>
    Sub DeleteGraph(ByRef oGraph As Object)
    ''' <summary>
    ''' Builds an IOTSystemPlotEx over a series at a timeframe. sProgId names a COM class by ProgID,
    ''' and oChild is passed as a plain Object.
    ''' </summary>
    Function CreateSystemPlot(ByVal oDP As IOTDP, ByVal nPeriodicity As enuPeriodicity, _
                              ByVal nCompression As Short, ByVal sCaption As String, _
                              ByVal sName As String, ByVal nPlotType As enuPlotType, ByVal sProgId As String, ByVal oChild As Object) As IOTSystemPlotEx
    Sub DeleteSystemPlot(ByVal oSystemPlot As IOTSystemPlotEx)
    ReadOnly Property SelectedGraph() As IOTGraph
    ReadOnly Property OTPicture() As IOTPicture
    'Graph Mode
    Property GraphMode() As enuPCDGraphMode
    Function KeyDown(ByVal nKeyCode As Short, ByVal nShift As enuKeyMasks) As Boolean
    Function DoubleClick(ByVal fX As Single, ByVal fY As Single) As Boolean
    Function MouseDown(ByVal nButton As enuMouseButtons, _
                        ByVal nShift As enuKeyMasks, _
                        ByVal fX As Single, ByVal fY As Single) As Boolean
    Function MouseMove(ByVal nButton As enuMouseButtons, _
                        ByVal nShift As enuKeyMasks, _
                        ByVal fX As Single, ByVal fY As Single) As Boolean
    Function MouseUp(ByVal nButton As enuMouseButtons, _
                        ByVal nShift As enuKeyMasks, _
                        ByVal fX As Single, ByVal fY As Single) As Boolean

End Interface

' Mouse over-rides
<Guid("C51D851F-1811-4375-9F5A-F6971962187C")> _
Public Interface IOTGraph
    ''' <summary>
    ''' Initialize hands the graph its picture, its manager (a back-reference) and its series.
    ''' Terminate is the matching teardown.
    ''' </summary>
    Sub Initialize(ByVal oPicture As IOTPicture, ByVal oGraphManager As IOTGraphManager, ByVal oDP As IOTDP)
    Sub Terminate()
    ''' <summary>
    ''' Ori_X, Ori_Y, Width and Height give the area to draw into. nStartRec..nEndRec selects which
    ''' series records to draw.
    ''' </summary>
    Sub Draw(ByVal Ori_X As Single, ByVal Ori_Y As Single, ByVal Width As Single, ByVal Height As Single, ByVal nStartRec As Integer, ByVal nEndRec As Integer)
    ''' <summary>
    ''' The mouse handlers receive the same region arguments as Draw, so hit-testing can use the
    ''' geometry of the last draw. Returning True marks the event as handled.
    ''' </summary>
    Function MouseDown(ByVal nButton As enuMouseButtons, _
                        ByVal nShift As enuKeyMasks, _
                        ByVal fX As Single, ByVal fY As Single, _
                        ByVal Ori_X As Single, _
                        ByVal Ori_Y As Single, _
                        ByVal Width As Single, _
                        ByVal Height As Single) As Boolean
    Function MouseMove(ByVal nButton As enuMouseButtons, _
                       ByVal nShift As enuKeyMasks, _
                       ByVal fX As Single, ByVal fY As Single, _
                       ByVal Ori_X As Single, _
                       ByVal Ori_Y As Single, _
                       ByVal Width As Single, _
                       ByVal Height As Single) As Boolean
    Function MouseUp(ByVal nButton As enuMouseButtons, _
                        ByVal nShift As enuKeyMasks, _
                        ByVal fX As Single, ByVal fY As Single, _
                        ByVal Ori_X As Single, _
                        ByVal Ori_Y As Single, _
                        ByVal Width As Single, _
                        ByVal Height As Single) As Boolean
    ''' <summary>
    ''' MouseScroll receives the origin but not Width or Height, and a raw Short key state instead
    ''' of enuKeyMasks.
    ''' </summary>
    Function MouseScroll(ByVal bScrollUp As Boolean, ByVal nKey As Short, ByVal fX As Single, ByVal fY As Single, ByVal Ori_X As Single, ByVal Ori_Y As Single) As Boolean

    Function DblClick(ByVal fX As Single, ByVal fY As Single, _
                      ByVal Ori_X As Single, ByVal Ori_Y As Single, _
                        ByVal Width As Single, ByVal Height As Single) As Boolean
    Function KeyDown(ByVal nKeyCode As Short, ByVal nShift As enuKeyMasks) As Boolean
    ''' <summary>
    ''' Delete is hit-test driven: it gets a point and a region and returns whether this graph took
    ''' the delete.
    ''' </summary>
    Function Delete(ByVal fX As Single, ByVal fY As Single, _
                      ByVal Ori_X As Single, ByVal Ori_Y As Single, _
                        ByVal Width As Single, ByVal Height As Single) As Boolean
    ''' <summary>
    ''' oParent is passed as a plain Object. The Boolean result reports the outcome of the settings
    ''' edit.
    ''' </summary>
    Function DoSettings(ByVal oParent As Object) As Boolean
    Sub Refresh()
    ''' <summary>
    ''' Takes a series, a date range and two points (the second Y is named fYy) and reports whether
    ''' the graph is outdated for them.
    ''' </summary>
    Function IsOutdated(ByVal oDP As IOTDP, ByVal dMinX As Date, ByVal dMaxX As Date, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fYy As Single) As Boolean
    ''' <summary>
    ''' Property access is keyed by a Short id with untyped Object values, so caller and
    ''' implementation must agree on the meaning of each id.
    ''' </summary>
    Function GetProperties(ByVal nPropId As Short) As Object
    Sub SetProperties(ByVal nPropId As Short, ByVal oValue As Object)
    ReadOnly Property [Type]() As enuGraphType
    ''' <summary>
    ''' GraphScale is a read/write Integer. Type and Dirty are read-only.
    ''' </summary>
    Property GraphScale() As Integer
    ReadOnly Property Dirty() As Boolean
    Property Selected() As Boolean
    Property DataObject() As IOTDP
    ReadOnly Property PictureObject() As IOTPicture
    'PCDObject Interface
    Function GetSettings() As Object
    ''' <summary>
    ''' GetSettings/SetSettings exchange an opaque Object. IsEmpty reports whether the graph holds
    ''' anything.
    ''' </summary>
    Sub SetSettings(ByVal oValue As Object)
    ReadOnly Property IsEmpty() As Boolean

    'Tag
    Function GetTag() As Object
    ''' <summary>
    ''' The tag is caller-owned data stored on the graph and not read by this contract.
    ''' </summary>
    Sub SetTag(ByVal oValue As Object)
    'Name
    ReadOnly Property Name() As String
    ''' <summary>
    ''' Move sets a new position and size through four Single arguments.
    ''' </summary>
    Sub Move(ByVal fX As Single, ByVal fY As Single, ByVal fWidth As Single, ByVal fHeight As Single)

End Interface

#End Region

#Region "Analysis"
''' <summary>
''' Listener for analysis results. Callbacks carry the IAnalyze source and the timeframe concerned.
''' </summary>
<Guid("9CB02395-82D0-4D1A-8A59-D59740E89327")> _
Public Interface IOTAnalyzeNotify

    ''' <summary>
    ''' The values are set explicitly to 0, 1 and 2, so renumbering them would change what existing
    ''' COM callers send. Outside this interface the enum is written
    ''' IOTAnalyzeNotify.enuAnalysisChangedType.
    ''' </summary>
    <Guid("4098877D-3C2E-4A4F-B119-C38B930DA14F")> _
    Enum enuAnalysisChangedType
        enuAnalysis_SeizePtrUsage = 0
        enuAnalysis_PtrChanged = 1
        enuAnalysis_StatusChanged = 2
    End Enum
    ''' <summary>
    ''' NotifyVote reports new voting output for one periodicity/compression. NotifyChange reports
    ''' the enum events above.
    ''' </summary>
    Sub NotifyVote(ByVal oAnalysis As IAnalyze, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    Sub NotifyChange(ByVal oAnalysis As IAnalyze, ByVal nMessage As enuAnalysisChangedType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    ReadOnly Property Name() As String
End Interface

#End Region


#Region "Seasonality"
#End Region

#Region "COT"
''' <summary>
''' Lifecycle of a COT data source backed by a database file. Initialize returns Boolean,
''' Initialized exposes that state later, and Terminate is the matching teardown.
''' </summary>
<Guid("F7CDE70A-1A43-4865-AF35-0C7BF2B818EE")> _
Public Interface IOTCot
    Function Initialize(ByVal sdbFileName As String) As Boolean
    Sub Update()
    Sub Terminate()
    ReadOnly Property Initialized() As Boolean
    ReadOnly Property DBFileName() As String
    ''' <summary>
    ''' CurrentDBStamp is read-only and returned as a String.
    ''' </summary>
    ReadOnly Property CurrentDBStamp() As String
End Interface

#End Region
#End Region

#Region "ClientServer"

#Region "Download"

''' <summary>
''' Vendor download client. Initialize, then Connect (which returns Boolean), then GetHistory or
''' GetQuote, then Disconnect. Timeout and retry counts are Short, so each is capped at 32767.
''' </summary>
<Guid("BBCF9E8C-EA08-4E26-85D8-70CBA4F64633")> _
Public Interface IOTDownload
    Sub Initialize(ByVal sUser As String, ByVal sPassword As String, ByVal nTimeOut As Short, ByVal nReTries As Short, ByVal nLoginRetries As Short)
    Function Connect() As Boolean
    Sub Disconnect()
    ''' <summary>
    ''' Fills the ByRef arrays with bars between dStartDate and dEndDate and reports how many
    ''' through nNumRecs. That count is a Short, so one call can report at most 32767 records.
    ''' </summary>
    Function GetHistory(ByVal sOTSymbol As String, ByVal sOTExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dStartDate As Date, ByVal dEndDate As Date, ByRef nNumRecs As Short, ByRef adArrDate() As Date, ByRef afArrOpen() As Single, ByRef afArrHigh() As Single, ByRef afArrLow() As Single, ByRef afArrClose() As Single, ByRef afArrVolume() As Single, ByRef afArrOpenInt() As Single) As Boolean
    ''' <summary>
    ''' Parallel arrays indexed by symbol: entry i of every input and output array refers to the
    ''' same symbol. abArrSuccess(i) marks whether that symbol's prices were filled, so a False
    ''' entry's prices should be ignored. nNumSymbols is a Short.
    ''' </summary>
    Function GetQuote(ByVal nNumSymbols As Short, ByRef asArrOTSymbol() As String, ByRef asArrOTExchange() As String, ByRef anArrOTSymbolType() As enuSymbolType, ByVal dQuoteDate As Date, ByRef abArrSuccess() As Boolean, ByRef afArrOpen() As Single, ByRef afArrHigh() As Single, ByRef afArrLow() As Single, ByRef afArrClose() As Single, ByRef afArrVolume() As Single, ByRef afArrOpenInt() As Single) As Boolean
    ReadOnly Property Connected() As Boolean
    ReadOnly Property VendorName() As String
    ''' <summary>
    ''' QuotesSeperate is a read-only vendor flag, spelled as declared.
    ''' </summary>
    ReadOnly Property QuotesSeperate() As Boolean
    ''' <summary>
    ''' Maps a symbol key to the vendor's own symbol string. VendorName identifies the vendor.
    ''' </summary>
    Function VendorSymbol(ByVal sOTSymbol As String, ByVal sOTExchange As String, ByVal nSymbolType As enuSymbolType) As String
End Interface

#End Region

#End Region

#Region "Symbol"

#Region "TimeZones"
''' <summary>
''' Converts dates between time zones identified by enuNSTimeZone. bUseDST decides whether daylight
''' saving is applied on each conversion. SystemTimeZone is read/write.
''' </summary>
<Guid("172F4FF9-6AD5-4D38-814B-38F5BA807B23")> _
Public Interface INSTimeZoneMgr
    Property SystemTimeZone() As enuNSTimeZone
    ReadOnly Property TimeZone(ByVal nTZId As enuNSTimeZone) As INSTimeZone
    ''' <summary>
    ''' ConvertDate takes both zones directly. The UTC pair below does half of that move each.
    ''' </summary>
    Function ConvertDate(ByVal dDate As Date, ByVal nTZFrom As enuNSTimeZone, ByVal nTZTo As enuNSTimeZone, ByVal bUseDST As Boolean) As Date
    Function ConvertDateToUTC(ByVal dTZDate As Date, ByVal nTZFrom As enuNSTimeZone, ByVal bUseDST As Boolean) As Date
    Function ConvertDateFromUTC(ByVal dUTCDate As Date, ByVal nTZTo As enuNSTimeZone, ByVal bUseDST As Boolean) As Date
    Function GetTimeZoneDisplayName(ByVal nTimeZoneId As enuNSTimeZone) As String
End Interface

''' <summary>
''' One time zone's offsets (Bias, StandardBias, DaylightBias, DiffGMT) as Doubles, plus a
''' daylight-range test for a date.
''' </summary>
<Guid("3D102021-C1F5-4FDF-9C39-24327F2A75FB")> _
Public Interface INSTimeZone
    ReadOnly Property Id() As enuNSTimeZone
    Function DateInDaylightRange(ByVal dDate As Date) As Boolean
    ReadOnly Property Bias() As Double
    ReadOnly Property StandardBias() As Double
    ReadOnly Property DaylightBias() As Double
    ReadOnly Property DiffGMT() As Double
    ''' <summary>
    ''' These conversions take the other zone as an INSTimeZone object, not an id, so the caller
    ''' fetches it first, for example through INSTimeZoneMgr.TimeZone.
    ''' </summary>
    Function ConvertDateFrom(ByVal dDate As Date, ByVal oTimeZoneFrom As INSTimeZone, ByVal bUseDST As Boolean) As Date
    Function ConvertDateTo(ByVal dDate As Date, ByVal oTimeZoneTo As INSTimeZone, ByVal bUseDST As Boolean) As Date
End Interface
#End Region

#Region "Symbol"
''' <summary>
''' Symbol record with typed fields for trading (tick size, margin, pip, spread, leverage, currency)
''' and a generic field store addressed by name.
''' </summary>
<Guid("C67CC22F-E766-4E23-BADD-F96C22B13A4E")> _
Public Interface INSSymbol
    Sub Initialize(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    ''' <summary>
    ''' GetSymbol returns an INSSymbol for another key set. Dispose releases this one.
    ''' </summary>
    Function GetSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As INSSymbol
    Sub Dispose()
    ''' <summary>
    ''' BeginUpdate and EndUpdate are a pair and should bracket a run of Set* calls.
    ''' </summary>
    Sub BeginUpdate()
    Sub EndUpdate()
    ReadOnly Property Symbol() As String
    ReadOnly Property Country() As String
    ReadOnly Property Exchange() As String
    ReadOnly Property MainExchange() As String
    ReadOnly Property BrokerRoute() As String
    ReadOnly Property SymbolType() As enuSymbolType
    ReadOnly Property TickSize() As Double
    ReadOnly Property Commodity() As String
    ReadOnly Property PriceFactor() As Double
    ReadOnly Property Margin() As Double
    ReadOnly Property TypicalPrice() As Single
    ReadOnly Property FirstNoticeDate() As Date
    ReadOnly Property Pip() As Double
    ReadOnly Property Spread() As Double
    ReadOnly Property Leverage() As Double
    ReadOnly Property GlobalCurrencyIndicator() As enuGlobalCurrencyIndicator
    ReadOnly Property CurrencyRate() As Double
    ''' <summary>
    ''' The generic accessors are addressed by field name and typed by method. FieldExists takes an
    ''' enuFieldType, so a field can be checked under the type the caller means to read.
    ''' </summary>
    Function FieldExists(ByVal sField As String, ByVal nType As enuFieldType) As Boolean
    Function GetString(ByVal sField As String) As String
    Sub SetString(ByVal sField As String, ByVal sValue As String)
    Function GetLong(ByVal sField As String) As Integer
    Sub SetLong(ByVal sField As String, ByVal lValue As Integer)
    Function GetDouble(ByVal sField As String) As Double
    Sub SetDouble(ByVal sField As String, ByVal dValue As Double)
    ''' <summary>
    ''' GetDate and SetDate carry a bConfirm flag that the other typed accessors lack.
    ''' </summary>
    Function GetDate(ByVal sField As String, ByVal bConfirm As Boolean) As Date
    Sub SetDate(ByVal sField As String, ByVal bConfirm As Boolean, ByVal dValue As Date)
    Function GetBoolean(ByVal sField As String) As Boolean
    Sub SetBoolean(ByVal sField As String, ByVal bValue As Boolean)
    Function SymbolExistsInFL(ByVal sSymbol As String, ByVal bAdd As Boolean) As Boolean
    ''' <summary>
    ''' Like IOTDPMgr.GetConfirmingSymbolOT, this writes a symbol into the caller's tDPSymbol. It
    ''' also returns that symbol's INSSymbol, with bAddd passed as its name stands.
    ''' </summary>
    Function GetConfirmSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef tDPSymbol As tSymbol, ByVal bAddd As Boolean) As INSSymbol
End Interface

#End Region

#Region "Trade Period"

''' <summary>
''' Calendar and session rules for one symbol at one periodicity and compression. Its conversion
''' methods take only dates because the timeframe is fixed on the object, as the read-only
''' Periodicity and Compression show.
''' </summary>
<Guid("F1BEEB7D-D2A3-4238-996B-83AE9E4A69D5")> _
Public Interface INSTradePeriodPC
    ''' <summary>
    ''' SetDP takes the concrete COTDPBase class, not IOTDP, so only series built on that class can
    ''' be attached.
    ''' </summary>
    Sub SetDP(ByVal oDP As COTDPBase)
    ReadOnly Property Country() As String
    ReadOnly Property Symbol() As String
    ReadOnly Property Exchange() As String
    ReadOnly Property Periodicity() As enuPeriodicity
    ReadOnly Property Compression() As Short
    ReadOnly Property TickSize() As Double
    ReadOnly Property PriceModifier() As Double
    ReadOnly Property NumSessions() As Short
    ReadOnly Property NumDailySessions() As Short
    ''' <summary>
    ''' Session times are looked up by a date plus a Short session number. NumSessions and
    ''' NumDailySessions are separate counts.
    ''' </summary>
    ReadOnly Property SessionOpen(ByVal dWeekDate As Date, ByVal nSession As Short) As Date
    ReadOnly Property SessionClose(ByVal dWeekDate As Date, ByVal nSession As Short) As Date
    ReadOnly Property SessionNumber(ByVal dDate As Date) As Short
    ReadOnly Property AllSessions() As Boolean
    ReadOnly Property NumBarsPerYear() As Integer
    ReadOnly Property TimeZone() As enuNSTimeZone
    Function MakeTradeDate(ByVal dDate As Date) As Date
    Function ConvertTBOToDate(ByVal lTBO As Integer) As Date
    Function ConvertDateToTBO(ByVal dDate As Date) As Integer
    Function DateBarsAfter(ByVal dDate As Date, ByVal lNumBars As Integer) As Date
    Function PrevTradeDate(ByVal dDate As Date) As Date
    Function NextTradeDate(ByVal dDate As Date) As Date
    Function NumTradeBarsBetween(ByVal dDate1 As Date, ByVal dDate2 As Date) As Integer
    ''' <summary>
    ''' Checks dDate at record nRec. On success it returns the corrected date and its TBO through
    ''' the ByRef parameters, and both outputs should be read only when the result is True.
    ''' </summary>
    Function ValidateDate(ByVal dDate As Date, ByVal nRec As Integer, ByRef dValidDate As Date, ByRef lTBO As Integer) As Boolean
    Function InSession(ByVal dDate As Date) As Boolean
    Function MakeOpenDate(ByVal dDate As Date) As Date
    Function MakeCloseDate(ByVal dDate As Date) As Date
    ''' <summary>
    ''' Local-to-exchange conversion and its reverse. Each takes its own bUseDST, and TimeZone gives
    ''' the exchange zone used.
    ''' </summary>
    Function DateTZLocalToExchange(ByVal dDate As Date, ByVal bUseDST As Boolean) As Date
    Function DateTZExchangeToLocal(ByVal dDate As Date, ByVal bUseDST As Boolean) As Date
    Function IsDuringDST(ByVal dDate As Date) As Boolean
    ''' <summary>
    ''' Returns Boolean and writes the adjusted date into dAdjustDate. bLocalTime selects whether
    ''' dDate is read as local time.
    ''' </summary>
    Function AdjustDailyDate(ByVal dDate As Date, ByVal bLocalTime As Boolean, ByRef dAdjustDate As Date) As Boolean
    Function IsValidDate(ByVal dDate As Date) As Boolean
    Function IsHoliday(ByVal dDate As Date) As Boolean
    ''' <summary>
    ''' The earliest and latest dates the trade period handles come back through two ByRef dates.
    ''' </summary>
    Sub GetDateBounds(ByRef pdMinDate As Date, ByRef pdMaxDate As Date)
    ''' <summary>
    ''' bReverse selects the direction of the DST adjustment.
    ''' </summary>
    Function AdjustDateDST(ByVal dDate As Date, ByVal bReverse As Boolean) As Date
End Interface

#End Region

#End Region

#Region "Strategies and Voting"

#Region "Notification"
''' <summary>
''' Tick listener. afTicks and adTimes are parallel arrays, with entry i of each describing the same
''' trade.
''' </summary>
<Guid("881CBEA8-52C6-48C9-843F-E7776BD7B820")> _
Public Interface IOTDataNotifyTicks
    Sub NotifyTrades(ByVal oRTData As IOTRTData, ByRef afTicks() As Single, ByRef adTimes() As Date)
    ReadOnly Property Name() As String
End Interface

#End Region

#Region "Signals, Voting, Tracks and Orders"

''' <summary>
''' Per-symbol store of strategy output, keyed by periodicity and compression: a vote line, numbered
''' tracks (one per system), filters and orders. A caller using a different timeframe pair sees a
''' separate set.
''' </summary>
<Guid("CBA1D98D-EE28-4507-833E-D4EDCA9B8505")> _
Public Interface INSVotingSignals
    ReadOnly Property Symbol() As String
    ReadOnly Property Country() As String
    ReadOnly Property Exchange() As String
    ReadOnly Property SymbolType() As enuSymbolType
    Property VotedPassed() As Boolean

    ''' <summary>
    ''' NumVotedSignals gives the count that VotedSignals fills. anSig, anRec, anLongScore and
    ''' anShortScore are parallel, with entry i of each describing one signal.
    ''' </summary>
    Function NumVotedSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    Function VotedSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef anSig() As Integer, ByRef anRec() As Integer, ByRef anLongScore() As Short, ByRef anShortScore() As Short) As Integer
    ''' <summary>
    ''' The range forms take lStartRec and lNumRec and have no anRec array, unlike the count-based
    ''' forms.
    ''' </summary>
    Function VotedSignalsRange(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef anSig() As Integer, ByRef anLongScore() As Short, ByRef anShortScore() As Short) As Integer
    Function VotedSignalsSource(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef asSource() As String) As Integer
    ''' <summary>
    ''' SetVoteLine writes the arrays that VotedSignals reads back. lNumSignals gives how many
    ''' entries of each array are used.
    ''' </summary>
    Sub SetVoteLine(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lNumSignals As Integer, ByRef anSig() As Integer, ByRef anRec() As Integer, ByRef anLongScore() As Short, ByRef anShortScore() As Short)
    Sub SetVoteLineRange(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef anSig() As Integer, ByRef anLongScore() As Short, ByRef anShortScore() As Short)
    Sub SetVoteLineSource(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lNumSignals As Integer, ByRef asSource() As String)
    ''' <summary>
    ''' AddSystem appends a track, with flags for passed and forced and an Integer color. A track is
    ''' later read by its position nIndex, from 0 up to NumTracks.
    ''' </summary>
    Sub AddSystem(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sSystem As String, ByVal bPassed As Boolean, ByVal bForced As Boolean, ByVal lColor As Integer, ByVal lNumSignals As Integer, ByRef anSig() As Integer, ByRef anRec() As Integer)
    Sub AddSystemRange(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sSystem As String, ByVal bPassed As Boolean, ByVal bForced As Boolean, ByVal lColor As Integer, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef anSig() As Integer)
    Function NumTracks(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    ''' <summary>
    ''' TrackSignals returns the stored name, flags, the system's own periodicity/compression,
    ''' signals and color through ByRef parameters.
    ''' </summary>
    Function TrackSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByRef sSystemName As String, ByRef bPassed As Boolean, ByRef bForced As Boolean, ByRef nSystemPeriodicity As enuPeriodicity, ByRef nSystemCompression As Short, ByRef anSig() As Integer, ByRef anRec() As Integer, ByRef lColor As Integer) As Integer
    Function TrackSignalsRange(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef sSystemName As String, ByRef bPassed As Boolean, ByRef bForced As Boolean, ByRef nSystemPeriodicity As enuPeriodicity, ByRef nSystemCompression As Short, ByRef anSig() As Integer, ByRef lColor As Integer) As Integer
    ''' <summary>
    ''' UpdateTrackIndex changes the flags of the track at nIndex. ClearTracks empties the tracks
    ''' for one timeframe pair only.
    ''' </summary>
    Sub UpdateTrackIndex(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sSystem As String, ByVal nIndex As Integer, ByVal bPassed As Boolean, ByVal bForced As Boolean)
    Sub ClearTracks(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    ''' <summary>
    ''' Filters are pairs of Boolean arrays, one for long and one for short, with lNumRec entries
    ''' used.
    ''' </summary>
    Sub SetVotedFilter(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lNumRec As Integer, ByRef abLong() As Boolean, ByRef abShort() As Boolean)
    Function VotedFilter(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef abLong() As Boolean, ByRef abShort() As Boolean) As Integer
    Sub AddFilter(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sName As String, ByVal sShortName As String, ByVal lNumRec As Integer, ByRef abLong() As Boolean, ByRef abShort() As Boolean)
    Function NumFilters(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    Function TrackFilter(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByRef sFilterName As String, ByRef sFilterShortName As String, ByRef abLong() As Boolean, ByRef abShort() As Boolean) As Integer
    Sub ClearFilters(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    Function NumOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    ''' <summary>
    ''' GetOrders and SetOrders exchange COrderStrategy arrays. NumOrders gives the count.
    ''' </summary>
    Function GetOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef atOrders() As COrderStrategy) As Integer
    Sub SetOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lNumOrders As Integer, ByRef atOrders() As COrderStrategy)

    ''' <summary>
    ''' TypeAnalyzeSettings is passed ByRef as a structure, so the callee works on the caller's own
    ''' copy.
    ''' </summary>
    Sub SaveOrders(ByVal oDP As INSDP, ByVal sProfileName As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tAnalyzeSettings As TypeAnalyzeSettings)

    'Used for Staistics
    Sub CalcVotedStatistics(ByVal oDP As INSDP, ByVal oSymbol As INSSymbol, ByVal oProfitData As IProfitData, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lRec As Integer, ByVal lBegBT As Integer, ByVal lLenBT As Integer, ByVal lBegFT As Integer, ByVal lLenFT As Integer, ByVal bAllStrategies As Boolean, ByRef tAnalyzeSettings As TypeAnalyzeSettings)
    ''' <summary>
    ''' Each statistics group has two paths. Calc* computes from a series, a symbol and profit data
    ''' over back-test (lBegBT/lLenBT) and forward-test (lBegFT/lLenFT) windows, while Set* stores
    ''' statistics the caller already has.
    ''' </summary>
    Sub SetVotedStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tStats As TSTATS)
    Sub CalcTrackStatistics(ByVal oDP As INSDP, ByVal oSymbol As INSSymbol, ByVal oProfitData As IProfitData, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByVal lRec As Integer, ByVal lBegBT As Integer, ByVal lLenBT As Integer, ByVal lBegFT As Integer, ByVal lLenFT As Integer)
    Sub SetTrackStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByRef tSysStats As TypeSysStats)
    ''' <summary>
    ''' VotedStatistics and TrackStatistics read stored statistics back into the caller's structure.
    ''' </summary>
    Sub VotedStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tStats As TSTATS)

    ''' <summary>
    ''' Computes statistics for a single date on the series. bAllStrategies chooses whether every
    ''' strategy is included.
    ''' </summary>
    Sub SignalStatistics(ByVal oDP As INSDP, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, _
                   ByVal dDate As Date, ByVal bAllStrategies As Boolean, ByRef tStats As TSTATS)
    Sub TrackStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByRef tStats As TypeSysStats)

    ''' <summary>
    ''' The Convert* methods move stored output from one series to another. The vote-line version
    ''' also takes the target symbol and commission settings.
    ''' </summary>
    Sub ConvertTracks(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oDPFrom As INSDP, ByVal oDPTo As INSDP)
    Sub ConvertFilters(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oDPFrom As INSDP, ByVal oDPTo As INSDP)
    Sub ConvertVoteLine(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oDPFrom As INSDP, ByVal oDPTo As INSDP, ByVal oSymbolTo As INSSymbol, ByRef tCommissions As TypeTradeCommissions)

    ''' <summary>
    ''' UniqueId and GetSignals(sUniqueId) let one store hold child stores found by id.
    ''' NumChildSignals is read/write.
    ''' </summary>
    ReadOnly Property UniqueId() As String
    ReadOnly Property HasVote() As Boolean
    ReadOnly Property HasTracks() As Boolean
    ReadOnly Property HasFilters() As Boolean

    Property NumChildSignals() As Integer
    Function GetSignals(ByVal sUniqueId As String) As INSVotingSignals

    Function GetStrategySignals(ByVal sUniqueId As String) As INSVotingSignals

    ''' <summary>
    ''' The three Booleans choose which parts (tracks, vote, filters) CopyTo copies into the target
    ''' store.
    ''' </summary>
    Sub CopyTo(ByVal oSignals As INSVotingSignals, ByVal bTracks As Boolean, ByVal bVote As Boolean, ByVal bFilters As Boolean)
    ''' <summary>
    ''' The four setters are the writable side of the read-only key properties.
    ''' </summary>
    Sub SetSymbol(ByVal sSymbol As String)
    Sub SetCountry(ByVal sCountry As String)
    Sub SetExchange(ByVal sExchange As String)
    Sub SetSymbolType(ByVal SymbolType As enuSymbolType)
End Interface

''' <summary>
''' Read-only subset of INSVotingSignals with identical signatures, so a store can be passed where
''' only the vote line and orders are needed.
''' </summary>
<Guid("7A009E2A-2902-4713-AEFB-4E7DEA356DA5")> Public Interface INSVoteLine
    Function NumVotedSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    Function VotedSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef anSig() As Integer, ByRef anRec() As Integer, ByRef anLongScore() As Short, ByRef anShortScore() As Short) As Integer
    Function NumOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    Function GetOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef atOrders() As COrderStrategy) As Integer
    Sub VotedStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tStats As TSTATS)
End Interface

#End Region

#Region "Blocks"

''' <summary>
''' Strategy component that analyses a series into an INSVotingSignals store and plots, edits and
''' saves its own settings. HasVote, HasTracks and HasFilters report which parts of the store it
''' fills.
''' </summary>
<Guid("5EDF4BC5-AF87-42A7-83A9-3FDA060E872A")> _
Public Interface INSStrategyBlock
    Function Name() As String
    Property UniqueID() As String

    ReadOnly Property Symbol() As String
    ReadOnly Property Timeframe() As Integer
    ReadOnly Property Dirty() As Boolean

    Function Description() As String
    Function LongDescription() As String

    ReadOnly Property HasVote() As Boolean
    ReadOnly Property HasTracks() As Boolean
    ReadOnly Property HasFilters() As Boolean
    ReadOnly Property AcceptsMultipleConnections() As Boolean
    ReadOnly Property Trainable() As enuAITrain
    ReadOnly Property SettingsDate() As Date
    ''' <summary>
    ''' LoadSettings is overloaded. The longer form also receives an open DAO database and an
    ''' OleDbConnection, so a caller can supply connections it already holds.
    ''' </summary>
    Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String)


    Sub SaveSettings(ByVal sPath As String, ByVal bReSave As Boolean)
    ''' <summary>
    ''' delAddBlock is a delegate type declared on CStrategyBlockBase, which lets the editor call
    ''' back to add a block.
    ''' </summary>
    Function EditSettings(ByVal sProfileName As String, ByVal sPath As String, ByVal delAddBlock As CStrategyBlockBase.DelegateAddStrategyMakerBlock) As Boolean
    Sub DeleteSettings(ByVal sPath As String)
    ''' <summary>
    ''' Parallel arrays of periodicity and compression, with nNumPCs entries used.
    ''' </summary>
    Sub SetTimeFrames(ByVal nNumPCs As Short, ByRef anPeriodicity() As enuPeriodicity, ByRef anCompression() As Short)
    ''' <summary>
    ''' Runs over lStartRec for lNumRec records at one timeframe. oVotedSignals is ByRef, so the
    ''' callee can replace the caller's store object as well as fill it.
    ''' </summary>
    Sub Analyze(ByVal oDP As INSDP, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal bOptimize As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As INSSymbol, ByRef oVotedSignals As INSVotingSignals)
    ''' <summary>
    ''' Click handlers receive the mouse button, shift state and record or track context, and work
    ''' on the supplied signals store.
    ''' </summary>
    Sub ClickVote(ByVal nButton As Short, ByVal nShift As Short, ByVal sStrategyID As String, ByVal sBlockId As String, ByVal oDP As INSDP, ByVal oSignals As INSVotingSignals, ByVal oSymbol As INSSymbol, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lRec As Integer, ByVal sStrategyPath As String)
    Sub ClickTrack(ByVal nButton As Short, ByVal nShift As Short, ByVal sUniqueID As String, ByVal oDP As INSDP, ByVal oSignals As INSVotingSignals, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sName As String, ByVal nType As enuTrackType)
    Sub Plot(ByVal sUniqueId As String, ByVal sName As String, ByVal oDP As INSDP, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal oSymbol As INSSymbol, ByVal oSignals As INSVotingSignals, ByVal oPlot As IOTSystemPlot, ByVal oDisplaySettings As INSDisplaySettings)
    Sub GetCurrentStops(ByVal sUniqueId As String, ByVal oDP As INSDP, ByVal oSignals As INSVotingSignals, ByVal oStopInfo As INSStopInfo)
    ''' <summary>
    ''' Returns a Single array of parameters. bValidParams reports whether that array should be
    ''' used.
    ''' </summary>
    Function GetParametersOfRightClickedItem(ByVal sUniqueId As String, ByVal sName As String, ByVal oSignals As INSVotingSignals, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bSystem As Boolean, ByRef bValidParams As Boolean) As Single()

    Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String, ByVal oDB As dao.Database, ByVal oADOConn As System.Data.OleDb.OleDbConnection)

    ''' <summary>
    ''' Returns Boolean and fills signal and entry dates, the advisor, and the nearest stop's name
    ''' and level through ByRef parameters.
    ''' </summary>
    Function CurrentOrderDetails(ByVal oDP As INSDP, ByVal oSignals As INSVotingSignals, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef dSignalDate As Date, ByRef dEntryDate As Date, ByRef nAdvisor As Integer, ByRef sClosestStop As String, ByRef fClosestStopLevel As Single) As Boolean
    ''' <summary>
    ''' MechanicalExits and NoOptimization are parameterless Boolean queries on the block.
    ''' </summary>
    Function MechanicalExits() As Boolean
    Function NoOptimization() As Boolean
End Interface

#End Region

#End Region

#Region "Stops Interface"

''' <summary>
''' Stop rule that computes exits for a position entered at lEntryRec. Term, EntryCalcOption and
''' Active are read/write, each with a read-only *Used flag that reports whether the stop consults
''' that setting.
''' </summary>
<Guid("20EDC3F7-4B32-4D3F-B731-9AEC659AC393")> _
Public Interface INSStops
    ReadOnly Property StopLossType() As Boolean

    ''' <summary>
    ''' Results come back through the ByRef TypeExitInfo. The long and short advisor arrays are
    ''' ByRef too, so they are the caller's arrays.
    ''' </summary>
    Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As INSDP, ByVal oIndicators As INSIndicatorLib, _
                       ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, _
                       ByRef anLongAdvisor() As Short, ByRef anShortAdvisor() As Short, ByRef tExitInfo As TypeExitInfo)
    ''' <summary>
    ''' Plot takes an IOTSignals, not the INSVotingSignals used by strategy blocks.
    ''' </summary>
    Sub Plot(ByVal oDP As INSDP, ByVal oSignals As IOTSignals, ByVal oIndicators As INSIndicatorLib, ByVal oPlot As IOTSystemPlot, ByRef anLongAdvisor() As Short, ByRef anShortAdvisor() As Short)

    Property UseClosePrice() As Boolean

    Property Unit() As enuPriceUnit

    ''' <summary>
    ''' The members have no explicit values, so VB numbers them in order: enuHighLow = 0, enuClose =
    ''' 1, enuEntry = 2, enuOpen = 3. Inserting a member shifts every later value.
    ''' </summary>
    <Guid("4316E4A7-DB52-4F9E-86F4-03ED0E554E2E")> _
    Enum enuEntryCalcOptions
        enuHighLow
        enuClose
        enuEntry
        enuOpen
    End Enum

    Property EntryCalcOption() As enuEntryCalcOptions

    Property Term() As enuTerm
    ReadOnly Property TermUsed() As Boolean
    ReadOnly Property CalcOptionUsed() As Boolean

    ''' <summary>
    ''' Computes a stop level for an entry value over lEntryRec..lEndRec and writes it into the
    ''' ByRef fStopLevel.
    ''' </summary>
    Sub CalculateParam(ByVal fEntryValue As Single, ByRef fStopLevel As Single, _
                       ByVal oDP As INSDP, ByVal oIndicators As INSIndicatorLib, _
                       ByVal lEntryRec As Integer, ByVal lEndRec As Integer, ByVal bLong As Boolean)
    ReadOnly Property PriceBased() As Boolean
    ReadOnly Property ActiveOptionUsed() As Boolean
    Property Active() As Boolean

    ''' <summary>
    ''' Sequential layout keeps the fields in declaration order when marshaled, so reordering,
    ''' inserting or retyping a field changes the layout COM callers expect.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential), Guid("36B5A1BA-92B8-4A6A-84E0-5583EA0D6385")> _
  Structure TypeExitInfo
        'Use this procedure to tell the Strategy when we exited
        Dim nExitBar As Integer

        ''' <summary>
        ''' nSigExit records which enuStops kind caused the exit at nExitBar.
        ''' </summary>
        Dim nSigExit As enuStops

        'Trail Stop Loss info
        Dim fCurrentLossLevel As Single
        ''' <summary>
        ''' Current and next levels are kept for both the loss and profit sides, so a trailing stop
        ''' can report where it stands now and where it moves next.
        ''' </summary>
        Dim fNextLossLevel As Single
        Dim fCurrentProfitLevel As Single
        Dim fNextProfitLevel As Single
        ''' <summary>
        ''' fThreshold, bActive and nActiveBar describe the stop's activation point and the bar it
        ''' became active on.
        ''' </summary>
        Dim fThreshold As Single
        Dim bActive As Boolean
        Dim nActiveBar As Integer
        ''' <summary>
        ''' bDirection is a Boolean flag, as named.
        ''' </summary>
        Dim bDirection As Boolean
    End Structure
End Interface

#End Region
