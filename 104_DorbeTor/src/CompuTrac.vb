Imports System.Runtime.InteropServices


''' <summary>
''' IOTUtility combines the broker, order, position, order-notification, alert and fulcrum notify
''' contracts with IDisposable. An implementer must satisfy all of them, and a holder can pass it
''' wherever any one of those notify types is expected. The Guid fixes the COM identity, so changing
''' members under the same Guid breaks COM callers bound to the earlier layout.
''' </summary>
<Guid("0D3BDCC9-855A-43DD-B9AE-B259A913A9C6")> Public Interface IOTUtility
    Inherits IBrokerEventsNotify, IOrderEventsNotify
    Inherits IPositionEventsNotify, IOrderNotificationEventsNotify
    Inherits IAlertNotify, IFulcrumNotify
    Inherits IDisposable

    ''' <summary>
    ''' The values are set explicitly and start at 1, so an unset variable of this type (0) matches
    ''' no member. Give a new kind a new number rather than renumbering, since callers pass the
    ''' number itself.
    ''' </summary>
    <Guid("AE420A74-9F5E-4242-B971-05FB52A798FC")> _
    Enum enuSDKCollectionType
        enuIndicators = 1
        enuStops = 2
        enuSystems = 3
    End Enum

    '*******************************************************
    'Name: ProUser
    'PURPOSE:   return status of trials or delinquent accounts
    '*****************************************************
    ReadOnly Property ProUser() As Boolean
    '*******************************************************
    'Name: ProfileName
    'PURPOSE:   return active profile name
    '*****************************************************
    ReadOnly Property ProfileName() As String

    ReadOnly Property Mode() As enuMode


    Function MainHandle() As Integer
    '''<exclude/>
    Sub RelayBrokerConnection(ByVal bConnection As Boolean)
    '''<exclude/>
    Function ResetOpenPositions() As Boolean
    '''<exclude/>
    Sub SetFLPositionValue(ByVal oPosition As IPosition)
    '''<exclude/>
    Sub MainWindowDetails(ByRef oWindow As IWindowInfo)
    '*******************************************************
    'Name: GetSymbolInfo
    'INPUT:     sSymbol, what is the symbol you want the info for
    '           sCountry as string, the country of where the data
    '                    comes from
    'OUTPUT:    oSymbol (INSSymbol)
    'PURPOSE:   return the symbol info from the symbol table
    '*****************************************************
    Function GetSymbolInfo(ByVal sSymbol As String, ByVal sCountry As String, ByRef oSymbol As INSSymbol) As Boolean
    '*******************************************************
    'Name: GetCurrentPC
    'OUTPUT:         nPeriodicity  -- periodicity enum of current PC
    '                nCompression  -- compression of current PC
    'PURPOSE:        Returns the default PC that OT is currently set to use
    'PARAMETERS: none
    '*****************************************************
    Sub GetCurrentPC(ByRef nPeriodicity As enuPeriodicity, ByRef nCompression As Short)
    '*******************************************************
    'Name: GetCurrentSignalsAndPatterns
    'OUTPUT: atSymbolsLong()      -- current symbol
    '        anSignals()         -- current signals for sSymbol
    '        anPatterns()        -- current patterns for sSymbol
    '        asStrategiesLong()   -- current long strategies for sSymbol
    '       atSymbolsShort()
    '       anSignalsShort()
    '       anPatternsShort()
    '       asStrategiesShort()
    '       bUSeSecondList -- which list was found
    'PURPOSE: return a symbols signals and patterns
    'PARAMETERS: none
    'NOTES: Uses either the short and long lists depending on what is present.
    '''<exclude/>
    Sub GetCurrentSignalsAndPatterns(ByRef atSymbolsLong() As tSymbol, ByRef anSignalsLong() As enuSignals, _
                                       ByRef anPatternsLong() As enuPatternDirection, _
                                       ByRef asStrategiesLong() As String, _
                                       ByRef atSymbolsShort() As tSymbol, _
                                       ByRef anSignalsShort() As enuSignals, _
                                       ByRef anPatternsShort() As enuPatternDirection, _
                                       ByRef asStrategiesShort() As String, _
                                       ByRef bUseSecondList As Boolean)
    '''<exclude/>
    Function GetSDKCollection(ByVal nType As enuSDKCollectionType) As System.Collections.SortedList
    '''<exclude/>
    Sub RefreshChart(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
                            ByVal nSymbolType As enuSymbolType)
    '''<exclude/>
    Sub RefreshCharts()
    '''<exclude/>
    Function CreateStop(ByVal sProgID As String) As CStopBase
    '''<exclude/>
    Function CreateIndicator(ByVal sProgID As String) As CIndicatorBase
    '''<exclude/>
    Function IndicatorLib() As CIndicatorLibBase
    '''<exclude/>
    Function GetDataReference(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
                              ByVal nSymbolType As enuSymbolType, ByVal oDataNotify As IOTDataNotify) As IOTRTData
    '''<exclude/>
    Sub FreeDataReference(ByVal oData As IOTRTData, ByVal oDataNotify As IOTDataNotify)
    '''<exclude/>
    Sub SubscribeAnalyzeNotification(ByVal oNotify As INSAnalyzeNotify, ByRef sHandle As String)
    '''<exclude/>
    Sub UnSubscribeAnalyzeNotification(ByVal sHandle As String)

    '*******************************************************
    'Name: AddGraph
    'INPUT:     sSymbol(String)    the symbol of what you are passing
    '           sCountry(String)   the country of origination
    '           sExchange(String)  the exchange of origin
    '           nSymbolType(enuSymbolType)  the combination of any of the
    '                                  enuSymbol_ types
    '           oGraph         IOTGraph valid type
    ' NOTES: The result will be to create the required RTData object associated with
    '        the symbol if it is not already there.  It will then add the IOTGraph object
    '        to the RTData and set the default periodicity and compression ot IOTGraph.PC
    '        if they are the defaults
    'OUTPUT: True or False if add was able to or not
    'PURPOSE: Function to add an IOTGraph object to the RTData object.
    '*****************************************************
    Function AddGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
                       ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, _
                       ByVal nCompression As Short, ByVal oGraph As IOTGraph) As Boolean
    '*******************************************************
    'Name: ChangeGraph
    'INPUT:     sSymbol(String)    the symbol of what you are passing
    '           sCountry(String)   the country of origination
    '           sExchange(String)  the exchange of origin
    '           nSymbolType(enuSymbolType)  the combination of any of the
    '                                  enuSymbol_ types
    '           oGraph         IOTGraph valid type, object performing the change
    'OUTPUT: True or False if add was able to or not
    'PURPOSE: This function is used to complete computrac requests for a change on
    '         a chart. I.E. add an Indicator or Stop to a chart.
    '*****************************************************
    Function ChangeGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
                       ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, _
                       ByVal nCompression As Short, ByVal oGraph As IOTGraph) As Boolean

    '*******************************************************
    'Name: DeleteGraph
    'INPUT:     sSymbol(String)    the symbol of what you are passing
    '           sCountry(String)   the country of origination
    '           sExchange(String)  the exchange of origin
    '           nSymbolType(enuSymbolType)  the combination of any of the
    '                                  enuSymbol_ types
    '           oGraph         IOTGraph valid type
    'OUTPUT: True or False if add was able to or not
    'PURPOSE: Function to remove an IOTGraph object from the RTData object
    ' NOTES:  This call does NOT destroy the IOTGraph
    '*****************************************************
    Function DeleteGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
                      ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, _
                      ByVal nCompression As Short, ByVal oGraph As IOTGraph) As Boolean
    '*******************************************************
    'Name: GetGraph
    'INPUT:     sSymbol(String)    the symbol of what you are passing
    '           sCountry(String)   the country of origination
    '           sExchange(String)  the exchange of origin
    '           nSymbolType(enuSymbolType)  the combination of any of the
    '                                  enuSymbol_ types
    '           nPeriodicity   enuPeriodicity type
    '           nCompression   int type
    '           nGraphType     enuGraphType
    '           nTag    Tag value to search for
    'OUTPUT: nothing
    'PURPOSE: Function to find an IOTGraph object within the RTData object
    '*****************************************************
    Function GetGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
                      ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, _
                      ByVal nCompression As Short, ByVal nGraphType As enuGraphType, _
                      ByVal nTag As Integer) As IOTGraph
    ReadOnly Property ActiveChartHandle() As Integer
    ''' <summary>
    ''' Takes the same symbol, periodicity, compression and graph arguments as AddGraph, ChangeGraph
    ''' and DeleteGraph.
    ''' </summary>
    Function SelectGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
                       ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, _
                       ByVal nCompression As Short, ByVal oGraph As IOTGraph) As Boolean

    Function GetMarketDate(ByVal oTP As INSTradePeriodPC) As Date
    '*******************************************************
    'Name: EnableTrendlineAlert
    'INPUT:   sSymbol, symbol alert was created for, String
    '         sCountry, country of origin for the alert,   String
    '         sExchange,exchange symbol was sourced from,  String
    '         nSymbolType, the symbol type to search for,   enuSymbolType
    '         nAlertID, the ID of the alert,                Integer
    '         bEnable, do you want to enable the alert      Boolean
    '         nAlertLine, which line of the alert to enable
    '                     0=line1, 1=line2, 2=both          Integer
    ' NOTES: The result will be to find the chart if it is not
    'OUTPUT:  none
    'PURPOSE: Used to enable trendline alerts from outside OT
    '*****************************************************
    Sub EnableTrendlineAlert(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
                       ByVal nSymbolType As enuSymbolType, ByVal nAlertID As Integer, _
                       ByVal bEnable As Boolean, ByVal nAlertLine As Short)
    '*******************************************************
    'Name: RemoveTrendlineAlert
    'INPUT:   sSymbol, symbol alert was created for, String
    '         sCountry, country of origin for the alert,   String
    '         sExchange,exchange symbol was sourced from,  String
    '         nSymbolType, the symbol type to search for,   enuSymbolType
    '         nAlertID, the ID of the alert,                Integer
    ' NOTES: The result will be to find the chart if it is not
    'OUTPUT:  none
    'PURPOSE: Used to remove trendline alerts from outside OT
    '*****************************************************
    Sub RemoveTrendlineAlert(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
                             ByVal nSymbolType As enuSymbolType, ByVal nAlertID As Integer, ByVal bRemoveChart As Boolean)
    '*******************************************************
    'Name: RemoveFulcrum
    'INPUT:   sSymbol, symbol alert was created for, String
    '         sCountry, country of origin for the alert,   String
    '         sExchange,exchange symbol was sourced from,  String
    '         nSymbolType, the symbol type to search for,   enuSymbolType
    '         nFulcrumID,                Integer
    ' NOTES: The result will be to find the chart if it is not
    'OUTPUT:  none
    'PURPOSE: Used to remove fulcrums from outside OT
    '*****************************************************
    Sub RemoveFulcrum(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
                             ByVal nSymbolType As enuSymbolType, ByVal nFulcrumID As Integer)
    '*******************************************************
    'Name: LoadedPCS
    'OUTPUT:  LoadedPC(), the array of periodicity/compression combos found
    'PURPOSE: to return an array of enuPeriodicityCompression records that
    '         are appropriate to the current save periodicity choice
    'NOTES:  this object does not free the array, that is the responsibility
    '        of the calling object.  All loaded PCs will reference the same
    '        handle or object, so the index is active at all times once called.
    '        The active index is determined by the number of returned PCs.
    '        This function will always return 1 or more PCs
    '        to contain this index we need to subscribe to Synch and AutoSynch events
    '       "Synch" means the ID of the active PC or "LoadedPCs" has changed
    '       "AutoSynch" means that the active PC has changed I.E. D to DW
    '*****************************************************
    Function LoadedPCs(ByRef anPeriodicities() As enuPeriodicity, _
                                   ByRef anCompressions() As Short) As Long
    '*******************************************************
    'Name: SetBroker
    'INPUT:   sBroker , name of the broker to activate
    'OUTPUT:  none
    'PURPOSE: Setter function
    'NOTES: Most useful when called with OrderTikcet object
    '''<exclude/>
    Sub SetBroker(ByVal sBroker As String)
    '''<exclude/>
    Function SimMode() As Boolean
    '''<exclude/>
    Sub RefreshRowFL(ByVal sSymbol As String)

    '*******************************************************
    'Name: EnsureSymbolInFL()
    'Input: SymbolType Symbol to add to the Favorite List
    'OUTPUT: Success, Boolean
    '*****************************************************
    Function EnsureSymbolInFL(ByVal oSymbol As INSSymbol) As Boolean

    '*******************************************************
    'Name: ReplaceChart
    'Input: SymbolType Symbol to replace active chart
    'OUTPUT: none
    '*****************************************************
    Sub ReplaceChart(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
                      ByVal nSymbolType As enuSymbolType, _
                      ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, _
                      ByVal bAddSymbolToFL As Boolean, ByVal bSetQuickTrade As Boolean)

    '*******************************************************
    'Name: AddFloatingChart
    'Input: SymbolType Symbol to replace active chart
    'OUTPUT: none
    '*****************************************************
    Sub AddFloatingChart(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
                      ByVal nSymbolType As enuSymbolType, _
                      ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, _
                      ByVal bAddSymbolToFL As Boolean, ByVal bSetQuickTrade As Boolean)
    '*******************************************************
    'Name: PeriodicityCompression,
    'INPUT: pc pair
    'OUTPUT:  none
    'PURPOSE: Used to update watchers of time scale
    'NOTES: Called after Instrument arrives, to sync watcher with chart
    '''<exclude/>
    Sub PeriodicityCompression(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    '*******************************************************
    'Name: MainChartDetails
    'OUTPUT: Window info class
    'PURPOSE: This function will provide a window information
    '         about the currently active chart window.
    '''<exclude/>
    Sub MainChartDetails(ByRef oWindow As IWindowInfo)
    '''<exclude/>
    Sub NotificationsAlert(ByVal bEnable As Boolean)
    '*******************************************************
    'Name: PerformDalrizaSubCheck
    'INPUT:
    'OUTPUT: None
    'PURPOSE: This function will call the subscription processing
    '''<exclude/>
    Sub PerformDalrizaSubCheck()
    ''' <exclude/>
    Sub RefreshBrokerList()
    '''<exclude/>
    Sub RelayEliteConnection(ByVal bConnection As Boolean)
    '''<exclude/>
    Function DoBrokerageAgreementCheck() As Boolean


    ''' <summary>
    ''' Read counterpart of SetSendTradesToElite. It uses the same broker and account key, and the
    ''' account name, account ID and trade-view flag come back ByRef instead of being passed in.
    ''' </summary>
    Function GetSendTradesToElite(ByVal sBroker As String, ByVal sAccountName As String, ByRef sETAccountName As String, ByRef nETAccountID As Integer, ByRef bTradeView As Boolean) As Boolean
    '*******************************************************
    'Name: SetSendTradesToElite
    'INPUT:
    'OUTPUT:  None
    'PURPOSE: To set the send-to-tradeview flag to ElitePortfolio
    '''<exclude/>
    Sub SetSendTradesToElite(ByVal sBroker As String, ByVal sAccountName As String, ByVal sETAccountName As String, ByVal nETAccountID As Integer, _
                    ByVal bSend As Boolean, ByVal bTradeView As Boolean)
    '*******************************************************
    'Name: CurrentOrderDetails
    'OUTPUT: various signal, entry, stop and chart information
    'PURPOSE: This function will provide comapany info
    'NOTES: for showing the chart of the Market Place Company
    '''<exclude/>
    Function CurrentOrderDetails(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
                        ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, _
                        ByRef dSignalDate As Date, ByRef dEntryDate As Date, ByRef nAdvisor As Integer, _
                        ByRef sClosestStop As String, ByRef fClosestStopLevel As Single, _
                        ByRef sChartTemplate As String) As Boolean
    '*******************************************************
    'Name: SwitchSessionsView
    'INPUT:
    'OUTPUT: none
    'PURPOSE: Switches Sessions view in Position Window
    '''<exclude/>
    Sub SwitchSessionsView(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
                           ByVal nSymbolType As enuSymbolType)

    '''<exclude/>
    Sub SetEliteTraderConnection(ByVal bConnected As Boolean)

    ''' <summary>
    ''' Gives the text for an IOrder order type. OrderTIFToString below does the same for the time
    ''' in force.
    ''' </summary>
    Function OrderTypeToString(ByVal nOrderType As IOrder.enuOrderType) As String
    Function OrderTIFToString(ByVal nOrderTIF As IOrder.enuTimeInForce) As String

    ''' <summary>
    ''' Both classifiers take only the order type, not an order, so they can be called before any
    ''' order object exists.
    ''' </summary>
    Function IsLimitOrder(ByVal nOrderType As IOrder.enuOrderType) As Boolean
    Function IsStopOrder(ByVal nOrderType As IOrder.enuOrderType) As Boolean
    ReadOnly Property CustNum() As Integer
    ReadOnly Property DalrizaInternal() As Boolean  'allows switching of demo trading modes and other things
End Interface

''' <summary>
''' Receives script-change notices. Name and priority are read-only to the notifier, and the unique
''' ID is the only member it can set.
''' </summary>
<Guid("D026DA4D-5347-4A18-8A1B-B766AD4E7312")> Public Interface IOTVBAScriptNotify
    ReadOnly Property VBAScriptNotifyName() As String
    ''' <summary>
    ''' This is the only writable member of the interface.
    ''' </summary>
    Property VBAScriptNotifyUniqueID() As Integer
    ReadOnly Property VBAScriptNotifyPriority() As enumNotifyPriority
    Sub VBAScriptDeleted(ByVal nType As enumVBAScriptType, ByVal sProgID As String)
    ''' <summary>
    ''' anType and asProgID are parallel arrays: entry i of one goes with entry i of the other, so
    ''' both must have the same length.
    ''' </summary>
    Sub VBAScriptChanged(ByRef anType() As enumVBAScriptType, ByRef asProgID() As String)
    ''' <summary>
    ''' A separate call with no arguments, apart from the per-batch VBAScriptChanged call.
    ''' </summary>
    Sub VBAScriptChangedFinalCall()
    Sub DelegatesUpdated(ByVal nType As enuVBACompileProject)
End Interface
