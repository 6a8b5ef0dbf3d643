' Computes the class's feature-authorization state in one pass. Initialize first rebuilds the
' mabSystemAuthorized list from a fixed sequence of InitializeSystem ids. Then, for each module,
' it fills a 128-byte buffer with pseudo-random values, wraps the buffer in a new
' CSecurityDescriptor, raises that module's Authorize event with both objects, and stores
' oDescriptor.Authorized() in the module's Boolean field. Event handlers run synchronously inside
' RaiseEvent, so each field reflects whatever the handlers did to the descriptor before
' Authorized() is read. The NSP list helpers run partway through, and mbInitialized is set only
' after every flag has been assigned.
Option Strict Off
Option Explicit On

Imports OSUtility


Partial Public Class CSecurity

    ''' <summary>
    ''' Friend, so only code in the same assembly can call it. It takes no input and returns
    ''' nothing; its results live in the class fields it assigns. There is no Try block, so an
    ''' exception from any handler or helper propagates out at once. Earlier flags then keep their
    ''' new values, later ones keep their prior values, and mbInitialized is not changed. Calling it
    ''' again recomputes every flag and rebuilds mabSystemAuthorized from scratch.
    ''' </summary>
    Friend Sub Initialize()

        ' An upper bound of 127 gives 128 bytes, indices 0 through 127. The same array object is
        ' refilled and passed to every event below rather than allocated per module, so a handler
        ' that keeps a reference to it will see its contents change at the next refill.
        Dim abSignature(127) As Byte
        ' Reassigned to a new instance for every module, so the next module's flag is never read
        ' from a descriptor that an earlier section's handler has already worked on.
        Dim oDescriptor As CSecurityDescriptor
        ' One counter serves all the refill loops; each For statement resets it to 0, so no value
        ' carries from one section to the next.
        Dim lIdx As Integer

        '****************************************************************
        '*** P/L System
        '****************************************************************

        ReDim mabSystemAuthorized(0)
        ' ReDim without Preserve discards any previous contents, so it must run before the
        ' InitializeSystem calls; placed after them, it would wipe whatever they record. Slot 0 is
        ' set True directly, so the array holds at least this element whatever the calls below do.
        ' A second call to Initialize starts again from this single element.
        mabSystemAuthorized(0) = True

        ' Ids are registered with one call per id in ascending order from 200 to 304, with gaps.
        ' Because there is no range loop, each included id has its own line, and adding or
        ' dropping an id means editing a single line. Replacing these lines with a loop over the
        ' range would also register the skipped ids.
        InitializeSystem(200)
        InitializeSystem(201)
        InitializeSystem(202)
        InitializeSystem(203)
        InitializeSystem(204)
        InitializeSystem(205)
        InitializeSystem(206)
        InitializeSystem(207)
        InitializeSystem(208)
        InitializeSystem(209)
        InitializeSystem(210)
        InitializeSystem(211)
        InitializeSystem(212)
        InitializeSystem(213)
        InitializeSystem(214)
        InitializeSystem(215)
        ' 216 is not in the sequence; the calls jump from 215 to 217.
        InitializeSystem(217)
        InitializeSystem(218)
        InitializeSystem(219)
        InitializeSystem(220)
        InitializeSystem(221)
        InitializeSystem(222)
        InitializeSystem(223)
        InitializeSystem(224)
        InitializeSystem(225)
        InitializeSystem(226)
        InitializeSystem(227)
        InitializeSystem(228)
        InitializeSystem(229)
        InitializeSystem(230)
        InitializeSystem(231)
        InitializeSystem(232)
        InitializeSystem(233)
        InitializeSystem(234)
        InitializeSystem(235)
        InitializeSystem(236)
        InitializeSystem(237)
        InitializeSystem(238)
        InitializeSystem(239)
        InitializeSystem(240)
        InitializeSystem(241)
        InitializeSystem(242)
        InitializeSystem(243)
        InitializeSystem(244)
        InitializeSystem(245)
        InitializeSystem(246)
        InitializeSystem(247)
        InitializeSystem(248)
        InitializeSystem(249)
        InitializeSystem(250)
        InitializeSystem(251)
        InitializeSystem(252)
        InitializeSystem(253)
        InitializeSystem(254)
        InitializeSystem(255)
        InitializeSystem(256)
        InitializeSystem(257)
        InitializeSystem(258)
        InitializeSystem(259)
        InitializeSystem(260)

        ' Ids 261 through 265 and 267 are not registered; 266 stands alone between 260 and 268.
        InitializeSystem(266)

        InitializeSystem(268)
        InitializeSystem(269)
        InitializeSystem(270)
        InitializeSystem(271)
        InitializeSystem(272)
        InitializeSystem(273)
        InitializeSystem(274)
        InitializeSystem(275)
        InitializeSystem(276)
        InitializeSystem(277)
        InitializeSystem(278)
        InitializeSystem(279)
        InitializeSystem(280)
        InitializeSystem(281)
        InitializeSystem(282)
        InitializeSystem(283)
        InitializeSystem(284)
        InitializeSystem(285)
        InitializeSystem(286)
        InitializeSystem(287)
        InitializeSystem(288)
        InitializeSystem(289)
        InitializeSystem(290)
        InitializeSystem(291)
        InitializeSystem(292)
        InitializeSystem(293)
        InitializeSystem(294)
        InitializeSystem(295)
        InitializeSystem(296)
        InitializeSystem(297)
        InitializeSystem(298)
        InitializeSystem(299)
        InitializeSystem(300)
        InitializeSystem(301)
        InitializeSystem(302)
        InitializeSystem(303)
        ' 304 is the highest id registered. Counting 200–215, 217–260, 266 and 268–304 gives 98
        ' InitializeSystem calls in all.
        InitializeSystem(304)

        ' Length - 1 is 127 here, so the loop covers every byte. Using Length itself as the upper
        ' bound would index 128 and throw IndexOutOfRangeException.
        For lIdx = 0 To abSignature.Length - 1
            ' Rnd returns a Single in [0, 1), so 255 * Rnd() lies in [0, 255). Assigning a Single
            ' to a Byte compiles only because Option Strict is Off, and the implicit conversion
            ' rounds to the nearest value with ties to even. Rnd 0.25 gives 63.75 and stores 64;
            ' 0.5 gives 127.5 and stores 128; 0.999 gives about 254.745 and stores 255. The result
            ' always fits in a Byte, so this line cannot overflow.
            abSignature(lIdx) = (255 * Rnd())
        Next


        ' Constructed after the refill, so abSignature already holds this section's bytes when the
        ' constructor runs. It is also constructed before the event, so the handler gets a
        ' descriptor that no earlier section's handler has seen.
        oDescriptor = New CSecurityDescriptor(abSignature)

        '****************************************************************
        '*** Strategy Builder
        '****************************************************************

        RaiseEvent AuthorizeStrategyBuilder(abSignature, oDescriptor)
        ' RaiseEvent calls every attached handler synchronously with the same array and
        ' descriptor, and Authorized() is read only after all of them return. If no handler is
        ' attached, RaiseEvent does nothing, and the flag is whatever a freshly constructed
        ' descriptor reports. The event, the field and the banner are tied together only by this
        ' pattern, not by any shared table.
        mbAuthorizedStrategyBuilder = oDescriptor.Authorized()

        ' The refill comes after the previous flag has been read, so the previous descriptor has
        ' finished its part before the bytes change. Each section therefore works from its own
        ' batch of random bytes.
        For lIdx = 0 To abSignature.Length - 1
            abSignature(lIdx) = (255 * Rnd())
        Next

        ' A new descriptor per module keeps one module's result from leaking into the next. If the
        ' old object were reused, whatever the previous handlers did to it would still be there
        ' when the next flag is read.
        oDescriptor = New CSecurityDescriptor(abSignature)

        '****************************************************************
        '*** Pattern Recognition
        '****************************************************************

        RaiseEvent AuthorizePatternRecognition(abSignature, oDescriptor)
        ' This section follows the same four steps as the one above: refill, construct, raise,
        ' read. Every later section repeats them with a different event and field, so a new module
        ' is added by copying one complete block and changing only those two names.
        mbAuthorizedPatterns = oDescriptor.Authorized()

        For lIdx = 0 To abSignature.Length - 1
            abSignature(lIdx) = (255 * Rnd())
        Next

        oDescriptor = New CSecurityDescriptor(abSignature)

        '****************************************************************
        '*** CPRM 3
        '****************************************************************

        RaiseEvent AuthorizeCPRM3(abSignature, oDescriptor)
        ' Each flag is assigned once per call, and nothing in this method reads it back.
        ' Reordering sections changes which events fire first and which part of the Rnd sequence
        ' each section's bytes come from, but not which field each result lands in.
        mbAuthorizedCPRM3 = oDescriptor.Authorized()

        For lIdx = 0 To abSignature.Length - 1
            abSignature(lIdx) = (255 * Rnd())
        Next

        oDescriptor = New CSecurityDescriptor(abSignature)

        '****************************************************************
        '*** CPRM 4
        '****************************************************************

        RaiseEvent AuthorizeCPRM4(abSignature, oDescriptor)
        ' Each section makes 128 Rnd calls, one per byte, all drawn from the one shared Rnd
        ' sequence. Inserting or removing a section therefore shifts the bytes that every later
        ' section receives.
        mbAuthorizedCPRM4 = oDescriptor.Authorized()

        For lIdx = 0 To abSignature.Length - 1
            abSignature(lIdx) = (255 * Rnd())
        Next

        oDescriptor = New CSecurityDescriptor(abSignature)

        '****************************************************************
        '*** CPRM 5
        '****************************************************************

        RaiseEvent AuthorizeCPRM5(abSignature, oDescriptor)
        mbAuthorizedCPRM5 = oDescriptor.Authorized()

        For lIdx = 0 To abSignature.Length - 1
            abSignature(lIdx) = (255 * Rnd())
        Next

        oDescriptor = New CSecurityDescriptor(abSignature)

        '****************************************************************
        '*** Cycle Trader
        '****************************************************************

        RaiseEvent AuthorizeAdvancedCycleTrader(abSignature, oDescriptor)
        ' The event is AuthorizeAdvancedCycleTrader and the field is
        ' mbAuthorizedAdvancedCycleTrader, which are longer than the banner text above. Search by
        ' these names, not by the banner.
        mbAuthorizedAdvancedCycleTrader = oDescriptor.Authorized()

        For lIdx = 0 To abSignature.Length - 1
            abSignature(lIdx) = (255 * Rnd())
        Next

        oDescriptor = New CSecurityDescriptor(abSignature)

        '****************************************************************
        '*** ARM2 Stocks 
        '****************************************************************

        RaiseEvent AuthorizeARM2Stocks(abSignature, oDescriptor)
        ' The ARM sections come in stocks, futures and funds triples for versions 2, 3 and 4. That
        ' makes nine separate events and nine fields, set one after another; a handler for one of
        ' them is not called for the others.
        mbAuthorizedARM2Stocks = oDescriptor.Authorized()

        For lIdx = 0 To abSignature.Length - 1
            abSignature(lIdx) = (255 * Rnd())
        Next

        oDescriptor = New CSecurityDescriptor(abSignature)

        '****************************************************************
        '*** ARM2 Futures
        '****************************************************************

        RaiseEvent AuthorizeARM2Futures(abSignature, oDescriptor)
        mbAuthorizedARM2Futures = oDescriptor.Authorized()

        For lIdx = 0 To abSignature.Length - 1
            abSignature(lIdx) = (255 * Rnd())
        Next

        oDescriptor = New CSecurityDescriptor(abSignature)

        '****************************************************************
        '*** ARM2 Funds
        '****************************************************************

        RaiseEvent AuthorizeARM2Funds(abSignature, oDescriptor)
        mbAuthorizedARM2Funds = oDescriptor.Authorized()

        For lIdx = 0 To abSignature.Length - 1
            abSignature(lIdx) = (255 * Rnd())
        Next

        oDescriptor = New CSecurityDescriptor(abSignature)

        '****************************************************************
        '*** ARM3 Stocks
        '****************************************************************

        RaiseEvent AuthorizeARM3Stocks(abSignature, oDescriptor)
        mbAuthorizedARM3Stocks = oDescriptor.Authorized()

        For lIdx = 0 To abSignature.Length - 1
            abSignature(lIdx) = (255 * Rnd())
        Next

        oDescriptor = New CSecurityDescriptor(abSignature)

        '****************************************************************
        '*** ARM3 Futures
        '****************************************************************

        RaiseEvent AuthorizeARM3Futures(abSignature, oDescriptor)
        mbAuthorizedARM3Futures = oDescriptor.Authorized()

        For lIdx = 0 To abSignature.Length - 1
            abSignature(lIdx) = (255 * Rnd())
        Next

        oDescriptor = New CSecurityDescriptor(abSignature)

        '****************************************************************
        '*** ARM3 Funds
        '****************************************************************

        RaiseEvent AuthorizeARM3Funds(abSignature, oDescriptor)
        mbAuthorizedARM3Funds = oDescriptor.Authorized()

        For lIdx = 0 To abSignature.Length - 1
            abSignature(lIdx) = (255 * Rnd())
        Next

        oDescriptor = New CSecurityDescriptor(abSignature)

        '****************************************************************
        '*** ARM4 Stocks
        '****************************************************************

        RaiseEvent AuthorizeARM4Stocks(abSignature, oDescriptor)
        mbAuthorizedARM4Stocks = oDescriptor.Authorized()

        For lIdx = 0 To abSignature.Length - 1
            abSignature(lIdx) = (255 * Rnd())
        Next

        oDescriptor = New CSecurityDescriptor(abSignature)

        '****************************************************************
        '*** ARM4 Futures
        '****************************************************************

        RaiseEvent AuthorizeARM4Futures(abSignature, oDescriptor)
        mbAuthorizedARM4Futures = oDescriptor.Authorized()

        For lIdx = 0 To abSignature.Length - 1
            abSignature(lIdx) = (255 * Rnd())
        Next

        oDescriptor = New CSecurityDescriptor(abSignature)

        '****************************************************************
        '*** ARM4 Funds
        '****************************************************************

        RaiseEvent AuthorizeARM4Funds(abSignature, oDescriptor)
        mbAuthorizedARM4Funds = oDescriptor.Authorized()

        For lIdx = 0 To abSignature.Length - 1
            abSignature(lIdx) = (255 * Rnd())
        Next

        oDescriptor = New CSecurityDescriptor(abSignature)

        '****************************************************************
        '*** XPress
        '****************************************************************

        RaiseEvent AuthorizeXPress(abSignature, oDescriptor)
        ' The result goes into mbOTXpress, not a field with an mbAuthorized prefix, so a search
        ' for that prefix will not find where this flag is set.
        mbOTXpress = oDescriptor.Authorized()

        For lIdx = 0 To abSignature.Length - 1
            abSignature(lIdx) = (255 * Rnd())
        Next

        oDescriptor = New CSecurityDescriptor(abSignature)

        '****************************************************************
        '*** XPS
        '****************************************************************

        RaiseEvent AuthorizeXPS(abSignature, oDescriptor)
        ' This result is also stored in a field without the mbAuthorized prefix, mbXPS.
        mbXPS = oDescriptor.Authorized()

        For lIdx = 0 To abSignature.Length - 1
            abSignature(lIdx) = (255 * Rnd())
        Next

        oDescriptor = New CSecurityDescriptor(abSignature)

        '****************************************************************
        '*** Futures
        '****************************************************************

        RaiseEvent AuthorizeFutures(abSignature, oDescriptor)
        mbAuthorizedFutures = oDescriptor.Authorized()

        For lIdx = 0 To abSignature.Length - 1
            abSignature(lIdx) = (255 * Rnd())
        Next

        oDescriptor = New CSecurityDescriptor(abSignature)

        '****************************************************************
        '*** RT
        '****************************************************************

        RaiseEvent AuthorizeRT(abSignature, oDescriptor)
        mbAuthorizedRT = oDescriptor.Authorized()

        For lIdx = 0 To abSignature.Length - 1
            abSignature(lIdx) = (255 * Rnd())
        Next

        oDescriptor = New CSecurityDescriptor(abSignature)

        '****************************************************************
        '*** Pro
        '****************************************************************

        RaiseEvent AuthorizePRO(abSignature, oDescriptor)
        mbAuthorizedPRO = oDescriptor.Authorized()

        For lIdx = 0 To abSignature.Length - 1
            abSignature(lIdx) = (255 * Rnd())
        Next

        oDescriptor = New CSecurityDescriptor(abSignature)

        '****************************************************************
        '*** GXTrader
        '****************************************************************

        RaiseEvent AuthorizeGXTrader(abSignature, oDescriptor)
        mbAuthorizedGXTrader = oDescriptor.Authorized()

        For lIdx = 0 To abSignature.Length - 1
            abSignature(lIdx) = (255 * Rnd())
        Next

        oDescriptor = New CSecurityDescriptor(abSignature)

        '****************************************************************
        '*** TradeKing
        '****************************************************************

        RaiseEvent AuthorizeTradeKing(abSignature, oDescriptor)
        mbAuthorizedTradeKing = oDescriptor.Authorized()

        For lIdx = 0 To abSignature.Length - 1
            abSignature(lIdx) = (255 * Rnd())
        Next

        oDescriptor = New CSecurityDescriptor(abSignature)

        '****************************************************************
        '*** Group Trader
        '****************************************************************

        RaiseEvent AuthorizeGroupTrader(abSignature, oDescriptor)
        mbAuthorizedGroupTrader = oDescriptor.Authorized()

        For lIdx = 0 To abSignature.Length - 1
            abSignature(lIdx) = (255 * Rnd())
        Next

        oDescriptor = New CSecurityDescriptor(abSignature)

        '****************************************************************
        '*** Group Trader 3
        '****************************************************************

        RaiseEvent AuthorizeGroupTrader3(abSignature, oDescriptor)
        mbAuthorizedGroupTrader3 = oDescriptor.Authorized()

        For lIdx = 0 To abSignature.Length - 1
            abSignature(lIdx) = (255 * Rnd())
        Next

        oDescriptor = New CSecurityDescriptor(abSignature)

        '****************************************************************
        '*** Group Trader 4
        '****************************************************************

        RaiseEvent AuthorizeGroupTrader4(abSignature, oDescriptor)
        mbAuthorizedGroupTrader4 = oDescriptor.Authorized()


        For lIdx = 0 To abSignature.Length - 1
            abSignature(lIdx) = (255 * Rnd())
        Next

        oDescriptor = New CSecurityDescriptor(abSignature)

        '****************************************************************
        '*** Brokerage
        '****************************************************************

        RaiseEvent AuthorizeBrokerage(abSignature, oDescriptor)
        ' Like every section, this one reads Authorized() immediately after its own event. A
        ' handler attached to an earlier event cannot affect this flag through the descriptor,
        ' because a new descriptor was created just above.
        mbAuthorizedBrokerage = oDescriptor.Authorized()

        For lIdx = 0 To abSignature.Length - 1
            abSignature(lIdx) = (255 * Rnd())
        Next

        oDescriptor = New CSecurityDescriptor(abSignature)

        '****************************************************************
        '*** Futures Trade Calculator
        '****************************************************************

        RaiseEvent AuthorizeFuturesTradeCalculator(abSignature, oDescriptor)
        mbAuthorizedFuturesTradeCalculator = oDescriptor.Authorized()

        For lIdx = 0 To abSignature.Length - 1
            abSignature(lIdx) = (255 * Rnd())
        Next

        oDescriptor = New CSecurityDescriptor(abSignature)

        '****************************************************************
        '*** Trade Scope
        '****************************************************************

        RaiseEvent AuthorizeTradeScope(abSignature, oDescriptor)
        mbAuthorizedTradeScope = oDescriptor.Authorized()


        For lIdx = 0 To abSignature.Length - 1
            abSignature(lIdx) = (255 * Rnd())
        Next

        oDescriptor = New CSecurityDescriptor(abSignature)

        '****************************************************************
        '*** Trade Scope 2
        '****************************************************************

        RaiseEvent AuthorizeTradeScope2(abSignature, oDescriptor)
        mbAuthorizedTradeScope2 = oDescriptor.Authorized()

        For lIdx = 0 To abSignature.Length - 1
            abSignature(lIdx) = (255 * Rnd())
        Next

        oDescriptor = New CSecurityDescriptor(abSignature)

        '****************************************************************
        '*** Trade on Advanced Chart Types
        '****************************************************************

        RaiseEvent AuthorizeTradeAdvancedChartTypes(abSignature, oDescriptor)
        ' The event AuthorizeTradeAdvancedChartTypes and the field
        ' mbAuthorizedTradeOnAdvancedChartTypes differ by the word On. Code elsewhere must use the
        ' field name exactly as written here.
        mbAuthorizedTradeOnAdvancedChartTypes = oDescriptor.Authorized()

        For lIdx = 0 To abSignature.Length - 1
            abSignature(lIdx) = (255 * Rnd())
        Next

        oDescriptor = New CSecurityDescriptor(abSignature)

        '****************************************************************
        '*** Trade Processor Client
        '****************************************************************

        RaiseEvent AuthorizeTradeProcessorClient(abSignature, oDescriptor)
        mbAuthorizedTradeProcessorClient = oDescriptor.Authorized()

        For lIdx = 0 To abSignature.Length - 1
            abSignature(lIdx) = (255 * Rnd())
        Next

        oDescriptor = New CSecurityDescriptor(abSignature)

        '****************************************************************
        '*** Trade Processor Server
        '****************************************************************

        RaiseEvent AuthorizeTradeProcessorServer(abSignature, oDescriptor)
        ' The client and server sections are separate events with separate flags, so either can be
        ' authorized without the other.
        mbAuthorizedTradeProcessorServer = oDescriptor.Authorized()

        For lIdx = 0 To abSignature.Length - 1
            abSignature(lIdx) = (255 * Rnd())
        Next

        oDescriptor = New CSecurityDescriptor(abSignature)

        '****************************************************************
        '*** Elite Trader
        '****************************************************************

        RaiseEvent AuthorizeEliteTrader(abSignature, oDescriptor)
        mbAuthorizedEliteTrader = oDescriptor.Authorized()

        For lIdx = 0 To abSignature.Length - 1
            abSignature(lIdx) = (255 * Rnd())
        Next

        oDescriptor = New CSecurityDescriptor(abSignature)

        '****************************************************************
        '*** ETF Trader
        '****************************************************************

        RaiseEvent AuthorizeETFTrader(abSignature, oDescriptor)
        ' The field is spelled mbAuthorizedETFrader while the event is AuthorizeETFTrader. Code
        ' that reads this flag must use the field's spelling.
        mbAuthorizedETFrader = oDescriptor.Authorized()

        For lIdx = 0 To abSignature.Length - 1
            abSignature(lIdx) = (255 * Rnd())
        Next

        oDescriptor = New CSecurityDescriptor(abSignature)

        '****************************************************************
        '*** FOLIOfn
        '****************************************************************

        RaiseEvent AuthorizeFOLIOfn(abSignature, oDescriptor)
        mbAuthorizedFOLIOfn = oDescriptor.Authorized()

        For lIdx = 0 To abSignature.Length - 1
            abSignature(lIdx) = (255 * Rnd())
        Next

        oDescriptor = New CSecurityDescriptor(abSignature)

        '****************************************************************
        '*** Fulcrum
        '****************************************************************

        RaiseEvent AuthorizeFulcrum(abSignature, oDescriptor)
        mbAuthorizedFulcrum = oDescriptor.Authorized()

        For lIdx = 0 To abSignature.Length - 1
            abSignature(lIdx) = (255 * Rnd())
        Next

        oDescriptor = New CSecurityDescriptor(abSignature)

        '****************************************************************
        '*** FulcrumBlock
        '****************************************************************

        RaiseEvent AuthorizeFulcrumBlock(abSignature, oDescriptor)
        ' This is the last flag set before the NSP list helpers run, so handlers for every event
        ' below run after those helpers have finished.
        mbAuthorizedFulcrumBlock = oDescriptor.Authorized()

        '****************************************************************
        '*** Add entries for NSP 31, 33, 35 and 41 to the list
        '****************************************************************
        InitializeNSP31()
        ' These helpers take no arguments and cannot reach abSignature or oDescriptor, which are
        ' locals of this method. They run in the order 31, 33, 35, 41, between the
        ' refill-and-raise sections and outside that pattern.
        InitializeNSP33()
        InitializeNSP35()
        InitializeNSP41()

        ' Refilling resumes after the helpers, so the next section still starts with fresh bytes
        ' and a fresh descriptor.
        For lIdx = 0 To abSignature.Length - 1
            abSignature(lIdx) = (255 * Rnd())
        Next

        oDescriptor = New CSecurityDescriptor(abSignature)

        '****************************************************************
        '*** Hot Strategy Finder
        '****************************************************************

        RaiseEvent AuthorizeHotStrategyFinder(abSignature, oDescriptor)
        mbAuthorizedHotStrategyFinder = oDescriptor.Authorized()

        For lIdx = 0 To abSignature.Length - 1
            abSignature(lIdx) = (255 * Rnd())
        Next

        oDescriptor = New CSecurityDescriptor(abSignature)

        '****************************************************************
        '*** ITS
        '****************************************************************

        RaiseEvent AuthorizeITS(abSignature, oDescriptor)
        mbAuthorizedITS = oDescriptor.Authorized()

        For lIdx = 0 To abSignature.Length - 1
            abSignature(lIdx) = (255 * Rnd())
        Next

        oDescriptor = New CSecurityDescriptor(abSignature)

        '****************************************************************
        '*** ATM3
        '****************************************************************

        RaiseEvent AuthorizeATM3(abSignature, oDescriptor)
        mbAuthorizedATM3 = oDescriptor.Authorized()

        For lIdx = 0 To abSignature.Length - 1
            abSignature(lIdx) = (255 * Rnd())
        Next

        oDescriptor = New CSecurityDescriptor(abSignature)

        '****************************************************************
        '*** ATM4
        '****************************************************************

        RaiseEvent AuthorizeATM4(abSignature, oDescriptor)
        mbAuthorizedATM4 = oDescriptor.Authorized()

        For lIdx = 0 To abSignature.Length - 1
            abSignature(lIdx) = (255 * Rnd())
        Next

        oDescriptor = New CSecurityDescriptor(abSignature)

        '****************************************************************
        '*** Seasonality
        '****************************************************************

        RaiseEvent AuthorizeSeasonality(abSignature, oDescriptor)
        mbAuthorizedSeasonality = oDescriptor.Authorized()

        For lIdx = 0 To abSignature.Length - 1
            abSignature(lIdx) = (255 * Rnd())
        Next

        oDescriptor = New CSecurityDescriptor(abSignature)

        '****************************************************************
        '*** Money Zone
        '****************************************************************

        RaiseEvent AuthorizeMoneyZone(abSignature, oDescriptor)
        mbAuthorizedMoneyZone = oDescriptor.Authorized()

        For lIdx = 0 To abSignature.Length - 1
            abSignature(lIdx) = (255 * Rnd())
        Next

        oDescriptor = New CSecurityDescriptor(abSignature)

        '****************************************************************
        '*** Money Zone 2
        '****************************************************************

        RaiseEvent AuthorizeMoneyZone2(abSignature, oDescriptor)
        mbAuthorizedMoneyZone2 = oDescriptor.Authorized()

        For lIdx = 0 To abSignature.Length - 1
            abSignature(lIdx) = (255 * Rnd())
        Next

        oDescriptor = New CSecurityDescriptor(abSignature)

        '****************************************************************
        '*** Omni Funds
        '****************************************************************

        RaiseEvent AuthorizeOmniFunds(abSignature, oDescriptor)
        mbAuthorizedOmniFunds = oDescriptor.Authorized()

        For lIdx = 0 To abSignature.Length - 1
            abSignature(lIdx) = (255 * Rnd())
        Next

        oDescriptor = New CSecurityDescriptor(abSignature)

        '****************************************************************
        '*** Trade Equalizer
        '****************************************************************

        RaiseEvent AuthorizeTradeEqualizer(abSignature, oDescriptor)
        mbAuthorizedTradeEqualizer = oDescriptor.Authorized()

        For lIdx = 0 To abSignature.Length - 1
            abSignature(lIdx) = (255 * Rnd())
        Next

        oDescriptor = New CSecurityDescriptor(abSignature)

        '****************************************************************
        '*** Options Module
        '****************************************************************

        RaiseEvent AuthorizeOptionsModule(abSignature, oDescriptor)
        ' The Options Module sections run from the unnumbered one through 6. Each raises its own
        ' event and sets its own field, so authorizing one leaves the others to their own
        ' handlers.
        mbAuthorizedOptionsModule = oDescriptor.Authorized()

        For lIdx = 0 To abSignature.Length - 1
            abSignature(lIdx) = (255 * Rnd())
        Next

        oDescriptor = New CSecurityDescriptor(abSignature)

        '****************************************************************
        '*** Options Module 2
        '****************************************************************

        RaiseEvent AuthorizeOptionsModule2(abSignature, oDescriptor)
        mbAuthorizedOptionsModule2 = oDescriptor.Authorized()

        For lIdx = 0 To abSignature.Length - 1
            abSignature(lIdx) = (255 * Rnd())
        Next

        oDescriptor = New CSecurityDescriptor(abSignature)

        '****************************************************************
        '*** Options Module 3
        '****************************************************************

        RaiseEvent AuthorizeOptionsModule3(abSignature, oDescriptor)
        mbAuthorizedOptionsModule3 = oDescriptor.Authorized()

        For lIdx = 0 To abSignature.Length - 1
            abSignature(lIdx) = (255 * Rnd())
        Next

        oDescriptor = New CSecurityDescriptor(abSignature)

        '****************************************************************
        '*** Options Module 4
        '****************************************************************

        RaiseEvent AuthorizeOptionsModule4(abSignature, oDescriptor)
        mbAuthorizedOptionsModule4 = oDescriptor.Authorized()

        For lIdx = 0 To abSignature.Length - 1
            abSignature(lIdx) = (255 * Rnd())
        Next

        oDescriptor = New CSecurityDescriptor(abSignature)

        '****************************************************************
        '*** Options Module 5
        '****************************************************************

        RaiseEvent AuthorizeOptionsModule5(abSignature, oDescriptor)
        mbAuthorizedOptionsModule5 = oDescriptor.Authorized()

        For lIdx = 0 To abSignature.Length - 1
            abSignature(lIdx) = (255 * Rnd())
        Next

        oDescriptor = New CSecurityDescriptor(abSignature)

        '****************************************************************
        '*** Options Module 6
        '****************************************************************

        RaiseEvent AuthorizeOptionsModule6(abSignature, oDescriptor)
        mbAuthorizedOptionsModule6 = oDescriptor.Authorized()

        For lIdx = 0 To abSignature.Length - 1
            abSignature(lIdx) = (255 * Rnd())
        Next

        oDescriptor = New CSecurityDescriptor(abSignature)

        '****************************************************************
        '*** Dalriza Internal
        '****************************************************************

        RaiseEvent AuthorizeDalrizaInternal(abSignature, oDescriptor)
        mbAuthorizedDalrizaInternal = oDescriptor.Authorized()

        For lIdx = 0 To abSignature.Length - 1
            abSignature(lIdx) = (255 * Rnd())
        Next

        oDescriptor = New CSecurityDescriptor(abSignature)

        '****************************************************************
        '*** Pair Trader
        '****************************************************************

        RaiseEvent AuthorizePairTrader(abSignature, oDescriptor)
        mbAuthorizedPairTrader = oDescriptor.Authorized()


        For lIdx = 0 To abSignature.Length - 1
            abSignature(lIdx) = (255 * Rnd())
        Next

        oDescriptor = New CSecurityDescriptor(abSignature)

        ' This section has no banner, but its refill loop and constructor are the lines just
        ' above, and the steps are unchanged.
        RaiseEvent AuthorizeDynamicTarget(abSignature, oDescriptor)
        mbAuthorizedDynamicTarget = oDescriptor.Authorized()


        For lIdx = 0 To abSignature.Length - 1
            abSignature(lIdx) = (255 * Rnd())
        Next

        oDescriptor = New CSecurityDescriptor(abSignature)

        RaiseEvent AuthorizeProfitView(abSignature, oDescriptor)
        mbAuthorizedProfitView = oDescriptor.Authorized()


        For lIdx = 0 To abSignature.Length - 1
            abSignature(lIdx) = (255 * Rnd())
        Next
      
        oDescriptor = New CSecurityDescriptor(abSignature)

        ' The unbannered sections continue through the next one. Each still pairs exactly one
        ' event with exactly one field.
        RaiseEvent AuthorizeRTM7(abSignature, oDescriptor)
        mbAuthorizedRTM7 = oDescriptor.Authorized()


        For lIdx = 0 To abSignature.Length - 1
            abSignature(lIdx) = (255 * Rnd())
        Next

        oDescriptor = New CSecurityDescriptor(abSignature)

        RaiseEvent AuthorizeRTX3(abSignature, oDescriptor)
        mbAuthorizedRTX3 = oDescriptor.Authorized()

        For lIdx = 0 To abSignature.Length - 1
            abSignature(lIdx) = (255 * Rnd())
        Next

        oDescriptor = New CSecurityDescriptor(abSignature)

        '****************************************************************
        '*** Seasonality2
        '****************************************************************

        RaiseEvent AuthorizeSeasonality2(abSignature, oDescriptor)
        mbAuthorizedSeasonality2 = oDescriptor.Authorized()

        For lIdx = 0 To abSignature.Length - 1
            abSignature(lIdx) = (255 * Rnd())
        Next

        oDescriptor = New CSecurityDescriptor(abSignature)


        '****************************************************************
        '*** Strategy WIzard3
        '****************************************************************

        RaiseEvent AuthorizeStrategyWizard3(abSignature, oDescriptor)
        ' Versions 3, 4 and 5 are three independent sections, each with its own flag; none of them
        ' sets another's field.
        mbAuthorizedStrategyWizard3 = oDescriptor.Authorized()

        For lIdx = 0 To abSignature.Length - 1
            abSignature(lIdx) = (255 * Rnd())
        Next

        oDescriptor = New CSecurityDescriptor(abSignature)

        '****************************************************************
        '*** Strategy WIzard4
        '****************************************************************

        RaiseEvent AuthorizeStrategyWizard4(abSignature, oDescriptor)
        mbAuthorizedStrategyWizard4 = oDescriptor.Authorized()

        For lIdx = 0 To abSignature.Length - 1
            abSignature(lIdx) = (255 * Rnd())
        Next

        oDescriptor = New CSecurityDescriptor(abSignature)

        '****************************************************************
        '*** Strategy WIzard5
        '****************************************************************

        RaiseEvent AuthorizeStrategyWizard5(abSignature, oDescriptor)
        mbAuthorizedStrategyWizard5 = oDescriptor.Authorized()

        For lIdx = 0 To abSignature.Length - 1
            abSignature(lIdx) = (255 * Rnd())
        Next

        oDescriptor = New CSecurityDescriptor(abSignature)

        '****************************************************************
        '*** Trade Throttle
        '****************************************************************

        RaiseEvent AuthorizeTradeThrottle(abSignature, oDescriptor)
        mbAuthorizedTradeThrottle = oDescriptor.Authorized()

        For lIdx = 0 To abSignature.Length - 1
            abSignature(lIdx) = (255 * Rnd())
        Next

        oDescriptor = New CSecurityDescriptor(abSignature)

        '****************************************************************
        '*** MVX15
        '****************************************************************

        RaiseEvent AuthorizeMVX15(abSignature, oDescriptor)
        mbAuthorizedMVX15 = oDescriptor.Authorized()

        For lIdx = 0 To abSignature.Length - 1
            abSignature(lIdx) = (255 * Rnd())
        Next

        oDescriptor = New CSecurityDescriptor(abSignature)

        '****************************************************************
        '*** XLS19
        '****************************************************************

        RaiseEvent AuthorizeXLS19(abSignature, oDescriptor)
        mbAuthorizedXLS19 = oDescriptor.Authorized()

        For lIdx = 0 To abSignature.Length - 1
            abSignature(lIdx) = (255 * Rnd())
        Next

        oDescriptor = New CSecurityDescriptor(abSignature)

        '****************************************************************
        '*** VelroniaRSI
        '****************************************************************

        RaiseEvent AuthorizeVelroniaRSI(abSignature, oDescriptor)
        ' The banner just below this line belongs to the next section. The refill loop that
        ' follows it prepares bytes for the event raised after it, not for this one.
        mbAuthorizedVelroniaRSI = oDescriptor.Authorized()


        '****************************************************************
        '*** MarketVision
        '****************************************************************
        For lIdx = 0 To abSignature.Length - 1
            ' From here on, the banners sit before the refill loop rather than before the
            ' RaiseEvent, but each section's steps are the same.
            abSignature(lIdx) = (255 * Rnd())
        Next

        oDescriptor = New CSecurityDescriptor(abSignature)

        RaiseEvent AuthorizeMarketVision(abSignature, oDescriptor)
        mbAuthorizedMarketVision = oDescriptor.Authorized()

        '****************************************************************
        '*** AllIndicators
        '****************************************************************

        For lIdx = 0 To abSignature.Length - 1
            abSignature(lIdx) = (255 * Rnd())
        Next

        oDescriptor = New CSecurityDescriptor(abSignature)

        RaiseEvent AuthorizeAllIndicators(abSignature, oDescriptor)
        mbAuthorizedAllIndicators = oDescriptor.Authorized()


        '****************************************************************
        '*** VT125EOD
        '****************************************************************
        For lIdx = 0 To abSignature.Length - 1
            abSignature(lIdx) = (255 * Rnd())
        Next

        oDescriptor = New CSecurityDescriptor(abSignature)

        RaiseEvent AuthorizeVT125EOD(abSignature, oDescriptor)
        ' The three VT125 sections differ only in their event and field, and each reads its flag
        ' right after its own event.
        mbAuthorizedVT125EOD = oDescriptor.Authorized()

        '****************************************************************
        '*** VT125RT
        '****************************************************************
        For lIdx = 0 To abSignature.Length - 1
            abSignature(lIdx) = (255 * Rnd())
        Next

        oDescriptor = New CSecurityDescriptor(abSignature)

        RaiseEvent AuthorizeVT125RT(abSignature, oDescriptor)
        mbAuthorizedVT125RT = oDescriptor.Authorized()

        '****************************************************************
        '*** VT125PRO
        '****************************************************************
        For lIdx = 0 To abSignature.Length - 1
            abSignature(lIdx) = (255 * Rnd())
        Next

        oDescriptor = New CSecurityDescriptor(abSignature)

        RaiseEvent AuthorizeVT125PRO(abSignature, oDescriptor)
        mbAuthorizedVT125PRO = oDescriptor.Authorized()
        '****************************************************************
        '*** Recurring
        '****************************************************************
        For lIdx = 0 To abSignature.Length - 1
            abSignature(lIdx) = (255 * Rnd())
        Next

        oDescriptor = New CSecurityDescriptor(abSignature)

        RaiseEvent AuthorizeRecurring(abSignature, oDescriptor)
        ' This is the final flag. The mbInitialized assignment below comes after every field this
        ' method sets, so code that checks mbInitialized before reading these flags finds all of
        ' them assigned. Any new section must go above that assignment.
        mbAuthorizedRecurring = oDescriptor.Authorized()

        'this SHOULD be the LAST AccountValue related code EXECUTED
        mbInitialized = True

    End Sub

End Class
