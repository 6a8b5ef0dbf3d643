' Initialize builds the class's authorization state in one pass. It resets the
' system-authorization array and passes a fixed series of numbers to InitializeSystem. Then, for
' each module, it fills a shared 128-byte buffer with random values, wraps the buffer in a new
' CSecurityDescriptor, raises that module's Authorize event with both, and copies the descriptor's
' Authorized() answer into the module's own field. The buffer, the loop counter and the descriptor
' variable are reused by every block, so each block refills the bytes before building its
' descriptor. The InitializeNSP routines and InitializeVotingEngine run between the FulcrumBlock
' and HotStrategyFinder checks, and mbInitialized is set only after everything else has returned.
Option Strict Off
Option Explicit On

Imports OSUtility

Partial Public Class CSecurity

    ''' <summary>
    ''' Everything runs synchronously on the caller's thread. A second call discards the old system
    ''' array, draws new random bytes for every module and overwrites every flag. If any step
    ''' throws, the flags written before it keep their new values, the flags after it keep their old
    ''' ones, and mbInitialized is not changed.
    ''' </summary>
    Public Sub Initialize()

        ' The upper bound is 127, so the buffer holds 128 bytes, indices 0 through 127. One buffer
        ' serves every module check rather than one per check, which is why each block overwrites
        ' all of it first.
        Dim abBytes(127) As Byte
        ' This counter is shared by every refill loop. Each loop runs it from 0 to abBytes.Length
        ' - 1, so changing the buffer size in its declaration alone is enough for the loops to
        ' follow.
        Dim lIndex As Integer
        ' Each module check assigns a new descriptor to this variable, and after that assignment
        ' the method holds no reference to the previous one.
        Dim oSecurityDescriptor As CSecurityDescriptor

        ' ReDim without Preserve throws away whatever the array held, so a repeated Initialize
        ' starts again from a single element. Index 0 is set True before any InitializeSystem call
        ' runs.
        ReDim mabSystemAuthorized(0)
        mabSystemAuthorized(0) = True

        ' Each call passes InitializeSystem one fixed number, in ascending order. This first run
        ' covers 200 through 260 but leaves out 216.
        Call InitializeSystem(200)
        Call InitializeSystem(201)
        Call InitializeSystem(202)
        Call InitializeSystem(203)
        Call InitializeSystem(204)
        Call InitializeSystem(205)
        Call InitializeSystem(206)
        Call InitializeSystem(207)
        Call InitializeSystem(208)
        Call InitializeSystem(209)
        Call InitializeSystem(210)
        Call InitializeSystem(211)
        Call InitializeSystem(212)
        Call InitializeSystem(213)
        Call InitializeSystem(214)
        Call InitializeSystem(215)
        Call InitializeSystem(217)
        Call InitializeSystem(218)
        Call InitializeSystem(219)
        Call InitializeSystem(220)
        Call InitializeSystem(221)
        Call InitializeSystem(222)
        Call InitializeSystem(223)
        Call InitializeSystem(224)
        Call InitializeSystem(225)
        Call InitializeSystem(226)
        Call InitializeSystem(227)
        Call InitializeSystem(228)
        Call InitializeSystem(229)
        Call InitializeSystem(230)
        Call InitializeSystem(231)
        Call InitializeSystem(232)
        Call InitializeSystem(233)
        Call InitializeSystem(234)
        Call InitializeSystem(235)
        Call InitializeSystem(236)
        Call InitializeSystem(237)
        Call InitializeSystem(238)
        Call InitializeSystem(239)
        Call InitializeSystem(240)
        Call InitializeSystem(241)
        Call InitializeSystem(242)
        Call InitializeSystem(243)
        Call InitializeSystem(244)
        Call InitializeSystem(245)
        Call InitializeSystem(246)
        Call InitializeSystem(247)
        Call InitializeSystem(248)
        Call InitializeSystem(249)
        Call InitializeSystem(250)
        Call InitializeSystem(251)
        Call InitializeSystem(252)
        Call InitializeSystem(253)
        Call InitializeSystem(254)
        Call InitializeSystem(255)
        Call InitializeSystem(256)
        Call InitializeSystem(257)
        Call InitializeSystem(258)
        Call InitializeSystem(259)
        Call InitializeSystem(260)

        ' The second run goes from 266 up to 304. The values 261 through 265 and 267 are not
        ' passed anywhere in this method.
        Call InitializeSystem(266)
        Call InitializeSystem(268)
        Call InitializeSystem(269)
        Call InitializeSystem(270)
        Call InitializeSystem(271)
        Call InitializeSystem(272)
        Call InitializeSystem(273)
        Call InitializeSystem(274)
        Call InitializeSystem(275)
        Call InitializeSystem(276)
        Call InitializeSystem(277)
        Call InitializeSystem(278)
        Call InitializeSystem(279)
        Call InitializeSystem(280)
        Call InitializeSystem(281)
        Call InitializeSystem(282)
        Call InitializeSystem(283)
        Call InitializeSystem(284)
        Call InitializeSystem(285)
        Call InitializeSystem(286)
        Call InitializeSystem(287)
        Call InitializeSystem(288)
        Call InitializeSystem(289)
        Call InitializeSystem(290)
        Call InitializeSystem(291)
        Call InitializeSystem(292)
        Call InitializeSystem(293)
        Call InitializeSystem(294)
        Call InitializeSystem(295)
        Call InitializeSystem(296)
        Call InitializeSystem(297)
        Call InitializeSystem(298)
        Call InitializeSystem(299)
        Call InitializeSystem(300)
        Call InitializeSystem(301)
        Call InitializeSystem(302)
        Call InitializeSystem(303)
        ' This is the last numbered call. Every InitializeSystem call has returned before the
        ' first random byte below is drawn.
        Call InitializeSystem(304)

        ' This is the code for AuthorizeStrategyBuilder - use as a template for other modules
        For lIndex = 0 To (abBytes.Length - 1)
            ' Rnd returns a Single that is at least 0 and below 1, so 255 * Rnd() lies in [0, 255)
            ' and CByte rounds it to the nearest whole number, with ties going to even. For
            ' example, a draw of 0.5 gives 127.5 and becomes 128, and 0.999 gives 254.745 and
            ' becomes 255. Every byte therefore stays within 0 to 255 and the conversion cannot
            ' overflow.
            abBytes(lIndex) = CByte(255 * Rnd())
        Next

        ' The descriptor is built from the bytes just drawn, and the same array object is then
        ' passed to the event. Handlers therefore see the same values the constructor received.
        oSecurityDescriptor = New CSecurityDescriptor(abBytes)
        ' RaiseEvent calls each subscribed handler in turn and returns only after they finish.
        ' With no handler attached it does nothing, and the descriptor reaches the next line with
        ' no handler having touched it.
        RaiseEvent AuthorizeStrategyBuilder(abBytes, oSecurityDescriptor)
        ' Authorized() is read only after every handler has returned. Its Boolean result is copied
        ' into the field, so later changes to this descriptor cannot alter the stored flag.
        mbAuthorizedStrategyBuilder = oSecurityDescriptor.Authorized()


        ' The buffer is refilled only after the previous module's flag has been stored, so
        ' overwriting it here cannot change an answer already recorded. Each module gets its own
        ' 128 freshly drawn bytes.
        For lIndex = 0 To (abBytes.Length - 1)
            abBytes(lIndex) = CByte(255 * Rnd())
        Next

        oSecurityDescriptor = New CSecurityDescriptor(abBytes)
        ' Each Authorize event is raised exactly once per Initialize call, in the order written
        ' here. A handler for a later module therefore runs after every earlier module's flag has
        ' already been reassigned.
        RaiseEvent AuthorizePatternRecognition(abBytes, oSecurityDescriptor)
        mbAuthorizedPatterns = oSecurityDescriptor.Authorized()

        For lIndex = 0 To (abBytes.Length - 1)
            abBytes(lIndex) = CByte(255 * Rnd())
        Next

        oSecurityDescriptor = New CSecurityDescriptor(abBytes)
        RaiseEvent AuthorizeCPRM3(abBytes, oSecurityDescriptor)
        mbAuthorizedCPRM3 = oSecurityDescriptor.Authorized()

        For lIndex = 0 To (abBytes.Length - 1)
            abBytes(lIndex) = CByte(255 * Rnd())
        Next

        oSecurityDescriptor = New CSecurityDescriptor(abBytes)
        RaiseEvent AuthorizeCPRM4(abBytes, oSecurityDescriptor)
        mbAuthorizedCPRM4 = oSecurityDescriptor.Authorized()

        For lIndex = 0 To (abBytes.Length - 1)
            abBytes(lIndex) = CByte(255 * Rnd())
        Next

        oSecurityDescriptor = New CSecurityDescriptor(abBytes)
        RaiseEvent AuthorizeCPRM5(abBytes, oSecurityDescriptor)
        mbAuthorizedCPRM5 = oSecurityDescriptor.Authorized()

        For lIndex = 0 To (abBytes.Length - 1)
            abBytes(lIndex) = CByte(255 * Rnd())
        Next

        oSecurityDescriptor = New CSecurityDescriptor(abBytes)
        RaiseEvent AuthorizeAdvancedCycleTrader(abBytes, oSecurityDescriptor)
        mbAuthorizedAdvancedCycleTrader = oSecurityDescriptor.Authorized()

        For lIndex = 0 To (abBytes.Length - 1)
            abBytes(lIndex) = CByte(255 * Rnd())
        Next

        oSecurityDescriptor = New CSecurityDescriptor(abBytes)
        ' The Stocks, Futures and Funds variants of each numbered ARM group get separate random
        ' bytes, separate events and separate fields. One of them being True says nothing about
        ' the other two.
        RaiseEvent AuthorizeARM2Stocks(abBytes, oSecurityDescriptor)
        mbAuthorizedARM2Stocks = oSecurityDescriptor.Authorized()

        For lIndex = 0 To (abBytes.Length - 1)
            abBytes(lIndex) = CByte(255 * Rnd())
        Next

        oSecurityDescriptor = New CSecurityDescriptor(abBytes)
        RaiseEvent AuthorizeARM2Futures(abBytes, oSecurityDescriptor)
        mbAuthorizedARM2Futures = oSecurityDescriptor.Authorized()

        For lIndex = 0 To (abBytes.Length - 1)
            abBytes(lIndex) = CByte(255 * Rnd())
        Next

        oSecurityDescriptor = New CSecurityDescriptor(abBytes)
        RaiseEvent AuthorizeARM2Funds(abBytes, oSecurityDescriptor)
        mbAuthorizedARM2Funds = oSecurityDescriptor.Authorized()

        For lIndex = 0 To (abBytes.Length - 1)
            abBytes(lIndex) = CByte(255 * Rnd())
        Next

        oSecurityDescriptor = New CSecurityDescriptor(abBytes)
        RaiseEvent AuthorizeARM3Stocks(abBytes, oSecurityDescriptor)
        mbAuthorizedARM3Stocks = oSecurityDescriptor.Authorized()

        For lIndex = 0 To (abBytes.Length - 1)
            abBytes(lIndex) = CByte(255 * Rnd())
        Next

        oSecurityDescriptor = New CSecurityDescriptor(abBytes)
        RaiseEvent AuthorizeARM3Futures(abBytes, oSecurityDescriptor)
        mbAuthorizedARM3Futures = oSecurityDescriptor.Authorized()

        For lIndex = 0 To (abBytes.Length - 1)
            abBytes(lIndex) = CByte(255 * Rnd())
        Next

        oSecurityDescriptor = New CSecurityDescriptor(abBytes)
        RaiseEvent AuthorizeARM3Funds(abBytes, oSecurityDescriptor)
        mbAuthorizedARM3Funds = oSecurityDescriptor.Authorized()

        For lIndex = 0 To (abBytes.Length - 1)
            abBytes(lIndex) = CByte(255 * Rnd())
        Next

        oSecurityDescriptor = New CSecurityDescriptor(abBytes)
        RaiseEvent AuthorizeARM4Stocks(abBytes, oSecurityDescriptor)
        mbAuthorizedARM4Stocks = oSecurityDescriptor.Authorized()

        For lIndex = 0 To (abBytes.Length - 1)
            abBytes(lIndex) = CByte(255 * Rnd())
        Next

        oSecurityDescriptor = New CSecurityDescriptor(abBytes)
        RaiseEvent AuthorizeARM4Futures(abBytes, oSecurityDescriptor)
        mbAuthorizedARM4Futures = oSecurityDescriptor.Authorized()

        For lIndex = 0 To (abBytes.Length - 1)
            abBytes(lIndex) = CByte(255 * Rnd())
        Next

        oSecurityDescriptor = New CSecurityDescriptor(abBytes)
        RaiseEvent AuthorizeARM4Funds(abBytes, oSecurityDescriptor)
        mbAuthorizedARM4Funds = oSecurityDescriptor.Authorized()

        For lIndex = 0 To (abBytes.Length - 1)
            abBytes(lIndex) = CByte(255 * Rnd())
        Next

        oSecurityDescriptor = New CSecurityDescriptor(abBytes)
        RaiseEvent AuthorizeXPress(abBytes, oSecurityDescriptor)
        ' The Xpress result goes into mbOTXpress, which does not follow the mbAuthorized naming of
        ' the other flags. Code that needs this module's flag must use that name.
        mbOTXpress = oSecurityDescriptor.Authorized()

        For lIndex = 0 To (abBytes.Length - 1)
            abBytes(lIndex) = CByte(255 * Rnd())
        Next

        oSecurityDescriptor = New CSecurityDescriptor(abBytes)
        RaiseEvent AuthorizeXPS(abBytes, oSecurityDescriptor)
        ' The XPS result is likewise stored under the short name mbXPS.
        mbXPS = oSecurityDescriptor.Authorized()

        For lIndex = 0 To (abBytes.Length - 1)
            abBytes(lIndex) = CByte(255 * Rnd())
        Next

        oSecurityDescriptor = New CSecurityDescriptor(abBytes)
        RaiseEvent AuthorizeFutures(abBytes, oSecurityDescriptor)
        ' mbAuthorizedFutures comes from its own event and is independent of the ARM futures flags
        ' set earlier.
        mbAuthorizedFutures = oSecurityDescriptor.Authorized()

        For lIndex = 0 To (abBytes.Length - 1)
            abBytes(lIndex) = CByte(255 * Rnd())
        Next

        oSecurityDescriptor = New CSecurityDescriptor(abBytes)
        RaiseEvent AuthorizeRT(abBytes, oSecurityDescriptor)
        mbAuthorizedRT = oSecurityDescriptor.Authorized()

        For lIndex = 0 To (abBytes.Length - 1)
            abBytes(lIndex) = CByte(255 * Rnd())
        Next

        oSecurityDescriptor = New CSecurityDescriptor(abBytes)
        RaiseEvent AuthorizePRO(abBytes, oSecurityDescriptor)
        mbAuthorizedPRO = oSecurityDescriptor.Authorized()

        For lIndex = 0 To (abBytes.Length - 1)
            abBytes(lIndex) = CByte(255 * Rnd())
        Next

        oSecurityDescriptor = New CSecurityDescriptor(abBytes)
        RaiseEvent AuthorizeGXTrader(abBytes, oSecurityDescriptor)
        mbAuthorizedGXTrader = oSecurityDescriptor.Authorized()

        For lIndex = 0 To (abBytes.Length - 1)
            abBytes(lIndex) = CByte(255 * Rnd())
        Next

        oSecurityDescriptor = New CSecurityDescriptor(abBytes)
        RaiseEvent AuthorizeTradeKing(abBytes, oSecurityDescriptor)
        mbAuthorizedTradeKing = oSecurityDescriptor.Authorized()

        For lIndex = 0 To (abBytes.Length - 1)
            abBytes(lIndex) = CByte(255 * Rnd())
        Next

        oSecurityDescriptor = New CSecurityDescriptor(abBytes)
        RaiseEvent AuthorizeGroupTrader(abBytes, oSecurityDescriptor)
        mbAuthorizedGroupTrader = oSecurityDescriptor.Authorized()

        For lIndex = 0 To (abBytes.Length - 1)
            abBytes(lIndex) = CByte(255 * Rnd())
        Next

        oSecurityDescriptor = New CSecurityDescriptor(abBytes)
        RaiseEvent AuthorizeGroupTrader3(abBytes, oSecurityDescriptor)
        mbAuthorizedGroupTrader3 = oSecurityDescriptor.Authorized()

        For lIndex = 0 To (abBytes.Length - 1)
            abBytes(lIndex) = CByte(255 * Rnd())
        Next

        oSecurityDescriptor = New CSecurityDescriptor(abBytes)
        RaiseEvent AuthorizeGroupTrader4(abBytes, oSecurityDescriptor)
        mbAuthorizedGroupTrader4 = oSecurityDescriptor.Authorized()

        For lIndex = 0 To (abBytes.Length - 1)
            abBytes(lIndex) = CByte(255 * Rnd())
        Next

        oSecurityDescriptor = New CSecurityDescriptor(abBytes)
        RaiseEvent AuthorizeBrokerage(abBytes, oSecurityDescriptor)
        mbAuthorizedBrokerage = oSecurityDescriptor.Authorized()

        For lIndex = 0 To (abBytes.Length - 1)
            abBytes(lIndex) = CByte(255 * Rnd())
        Next

        oSecurityDescriptor = New CSecurityDescriptor(abBytes)
        RaiseEvent AuthorizeFuturesTradeCalculator(abBytes, oSecurityDescriptor)
        mbAuthorizedFuturesTradeCalculator = oSecurityDescriptor.Authorized()

        For lIndex = 0 To (abBytes.Length - 1)
            abBytes(lIndex) = CByte(255 * Rnd())
        Next

        oSecurityDescriptor = New CSecurityDescriptor(abBytes)
        RaiseEvent AuthorizeTradeScope(abBytes, oSecurityDescriptor)
        mbAuthorizedTradeScope = oSecurityDescriptor.Authorized()

        For lIndex = 0 To (abBytes.Length - 1)
            abBytes(lIndex) = CByte(255 * Rnd())
        Next

        oSecurityDescriptor = New CSecurityDescriptor(abBytes)
        RaiseEvent AuthorizeTradeScope2(abBytes, oSecurityDescriptor)
        mbAuthorizedTradeScope2 = oSecurityDescriptor.Authorized()

        For lIndex = 0 To (abBytes.Length - 1)
            abBytes(lIndex) = CByte(255 * Rnd())
        Next

        oSecurityDescriptor = New CSecurityDescriptor(abBytes)
        RaiseEvent AuthorizeTradeAdvancedChartTypes(abBytes, oSecurityDescriptor)
        ' The event and field names differ here: AuthorizeTradeAdvancedChartTypes sets
        ' mbAuthorizedTradeOnAdvancedChartTypes, so a search for one name will not find the other.
        mbAuthorizedTradeOnAdvancedChartTypes = oSecurityDescriptor.Authorized()

        For lIndex = 0 To (abBytes.Length - 1)
            abBytes(lIndex) = CByte(255 * Rnd())
        Next

        oSecurityDescriptor = New CSecurityDescriptor(abBytes)
        RaiseEvent AuthorizeTradeProcessorClient(abBytes, oSecurityDescriptor)
        mbAuthorizedTradeProcessorClient = oSecurityDescriptor.Authorized()

        For lIndex = 0 To (abBytes.Length - 1)
            abBytes(lIndex) = CByte(255 * Rnd())
        Next

        oSecurityDescriptor = New CSecurityDescriptor(abBytes)
        RaiseEvent AuthorizeTradeProcessorServer(abBytes, oSecurityDescriptor)
        mbAuthorizedTradeProcessorServer = oSecurityDescriptor.Authorized()

        For lIndex = 0 To (abBytes.Length - 1)
            abBytes(lIndex) = CByte(255 * Rnd())
        Next

        oSecurityDescriptor = New CSecurityDescriptor(abBytes)
        RaiseEvent AuthorizeEliteTrader(abBytes, oSecurityDescriptor)
        mbAuthorizedEliteTrader = oSecurityDescriptor.Authorized()

        For lIndex = 0 To (abBytes.Length - 1)
            abBytes(lIndex) = CByte(255 * Rnd())
        Next

        oSecurityDescriptor = New CSecurityDescriptor(abBytes)
        RaiseEvent AuthorizeETFTrader(abBytes, oSecurityDescriptor)
        ' The ETFTrader result is stored in mbAuthorizedETFrader, spelled as it stands. A search
        ' using the event's name will not find this field.
        mbAuthorizedETFrader = oSecurityDescriptor.Authorized()

        For lIndex = 0 To (abBytes.Length - 1)
            abBytes(lIndex) = CByte(255 * Rnd())
        Next

        oSecurityDescriptor = New CSecurityDescriptor(abBytes)
        RaiseEvent AuthorizeFOLIOfn(abBytes, oSecurityDescriptor)
        mbAuthorizedFOLIOfn = oSecurityDescriptor.Authorized()

        For lIndex = 0 To (abBytes.Length - 1)
            abBytes(lIndex) = CByte(255 * Rnd())
        Next

        oSecurityDescriptor = New CSecurityDescriptor(abBytes)
        RaiseEvent AuthorizeFulcrum(abBytes, oSecurityDescriptor)
        mbAuthorizedFulcrum = oSecurityDescriptor.Authorized()

        For lIndex = 0 To (abBytes.Length - 1)
            abBytes(lIndex) = CByte(255 * Rnd())
        Next

        oSecurityDescriptor = New CSecurityDescriptor(abBytes)
        RaiseEvent AuthorizeFulcrumBlock(abBytes, oSecurityDescriptor)
        mbAuthorizedFulcrumBlock = oSecurityDescriptor.Authorized()


        ' The four NSP initializers and InitializeVotingEngine run after every flag above has been
        ' reassigned and before any flag below is. Anything these routines read from the later
        ' flags still holds its value from before this call.
        Call InitializeNSP31()

        Call InitializeNSP33()

        Call InitializeNSP35()

        Call InitializeNSP41()
        ' This call comes directly after InitializeNSP41 and before the next random draw. None of
        ' these five calls receives the buffer or a descriptor.
        Call InitializeVotingEngine()

        ' The module checks resume here. Until this loop overwrites it, the buffer still holds the
        ' bytes drawn for the FulcrumBlock check.
        For lIndex = 0 To (abBytes.Length - 1)
            abBytes(lIndex) = CByte(255 * Rnd())
        Next

        oSecurityDescriptor = New CSecurityDescriptor(abBytes)
        RaiseEvent AuthorizeHotStrategyFinder(abBytes, oSecurityDescriptor)
        mbAuthorizedHotStrategyFinder = oSecurityDescriptor.Authorized()

        For lIndex = 0 To (abBytes.Length - 1)
            abBytes(lIndex) = CByte(255 * Rnd())
        Next

        oSecurityDescriptor = New CSecurityDescriptor(abBytes)
        RaiseEvent AuthorizeITS(abBytes, oSecurityDescriptor)
        mbAuthorizedITS = oSecurityDescriptor.Authorized()

        For lIndex = 0 To (abBytes.Length - 1)
            abBytes(lIndex) = CByte(255 * Rnd())
        Next

        oSecurityDescriptor = New CSecurityDescriptor(abBytes)
        RaiseEvent AuthorizeATM3(abBytes, oSecurityDescriptor)
        mbAuthorizedATM3 = oSecurityDescriptor.Authorized()

        For lIndex = 0 To (abBytes.Length - 1)
            abBytes(lIndex) = CByte(255 * Rnd())
        Next

        oSecurityDescriptor = New CSecurityDescriptor(abBytes)
        RaiseEvent AuthorizeATM4(abBytes, oSecurityDescriptor)
        mbAuthorizedATM4 = oSecurityDescriptor.Authorized()

        For lIndex = 0 To (abBytes.Length - 1)
            abBytes(lIndex) = CByte(255 * Rnd())
        Next

        oSecurityDescriptor = New CSecurityDescriptor(abBytes)
        RaiseEvent AuthorizeSeasonality(abBytes, oSecurityDescriptor)
        mbAuthorizedSeasonality = oSecurityDescriptor.Authorized()

        For lIndex = 0 To (abBytes.Length - 1)
            abBytes(lIndex) = CByte(255 * Rnd())
        Next

        oSecurityDescriptor = New CSecurityDescriptor(abBytes)
        RaiseEvent AuthorizeMoneyZone(abBytes, oSecurityDescriptor)
        mbAuthorizedMoneyZone = oSecurityDescriptor.Authorized()

        For lIndex = 0 To (abBytes.Length - 1)
            abBytes(lIndex) = CByte(255 * Rnd())
        Next

        oSecurityDescriptor = New CSecurityDescriptor(abBytes)
        RaiseEvent AuthorizeMoneyZone2(abBytes, oSecurityDescriptor)
        mbAuthorizedMoneyZone2 = oSecurityDescriptor.Authorized()

        For lIndex = 0 To (abBytes.Length - 1)
            abBytes(lIndex) = CByte(255 * Rnd())
        Next

        oSecurityDescriptor = New CSecurityDescriptor(abBytes)
        RaiseEvent AuthorizeOmniFunds(abBytes, oSecurityDescriptor)
        mbAuthorizedOmniFunds = oSecurityDescriptor.Authorized()

        For lIndex = 0 To (abBytes.Length - 1)
            abBytes(lIndex) = CByte(255 * Rnd())
        Next

        oSecurityDescriptor = New CSecurityDescriptor(abBytes)
        RaiseEvent AuthorizeTradeEqualizer(abBytes, oSecurityDescriptor)
        mbAuthorizedTradeEqualizer = oSecurityDescriptor.Authorized()

        For lIndex = 0 To (abBytes.Length - 1)
            abBytes(lIndex) = CByte(255 * Rnd())
        Next

        oSecurityDescriptor = New CSecurityDescriptor(abBytes)
        ' The six options-module checks run back to back, each with its own event and field. A new
        ' module needs a whole copied block, including the refill loop, so that it does not reuse
        ' the previous module's bytes.
        RaiseEvent AuthorizeOptionsModule(abBytes, oSecurityDescriptor)
        mbAuthorizedOptionsModule = oSecurityDescriptor.Authorized()

        For lIndex = 0 To (abBytes.Length - 1)
            abBytes(lIndex) = CByte(255 * Rnd())
        Next

        oSecurityDescriptor = New CSecurityDescriptor(abBytes)
        RaiseEvent AuthorizeOptionsModule2(abBytes, oSecurityDescriptor)
        mbAuthorizedOptionsModule2 = oSecurityDescriptor.Authorized()

        For lIndex = 0 To (abBytes.Length - 1)
            abBytes(lIndex) = CByte(255 * Rnd())
        Next

        oSecurityDescriptor = New CSecurityDescriptor(abBytes)
        RaiseEvent AuthorizeOptionsModule3(abBytes, oSecurityDescriptor)
        mbAuthorizedOptionsModule3 = oSecurityDescriptor.Authorized()

        For lIndex = 0 To (abBytes.Length - 1)
            abBytes(lIndex) = CByte(255 * Rnd())
        Next

        oSecurityDescriptor = New CSecurityDescriptor(abBytes)
        RaiseEvent AuthorizeOptionsModule4(abBytes, oSecurityDescriptor)
        mbAuthorizedOptionsModule4 = oSecurityDescriptor.Authorized()

        For lIndex = 0 To (abBytes.Length - 1)
            abBytes(lIndex) = CByte(255 * Rnd())
        Next

        oSecurityDescriptor = New CSecurityDescriptor(abBytes)
        RaiseEvent AuthorizeOptionsModule5(abBytes, oSecurityDescriptor)
        mbAuthorizedOptionsModule5 = oSecurityDescriptor.Authorized()

        For lIndex = 0 To (abBytes.Length - 1)
            abBytes(lIndex) = CByte(255 * Rnd())
        Next

        oSecurityDescriptor = New CSecurityDescriptor(abBytes)
        RaiseEvent AuthorizeOptionsModule6(abBytes, oSecurityDescriptor)
        mbAuthorizedOptionsModule6 = oSecurityDescriptor.Authorized()

        For lIndex = 0 To (abBytes.Length - 1)
            abBytes(lIndex) = CByte(255 * Rnd())
        Next

        oSecurityDescriptor = New CSecurityDescriptor(abBytes)
        RaiseEvent AuthorizeDalrizaInternal(abBytes, oSecurityDescriptor)
        mbAuthorizedDalrizaInternal = oSecurityDescriptor.Authorized()

        For lIndex = 0 To (abBytes.Length - 1)
            abBytes(lIndex) = CByte(255 * Rnd())
        Next

        oSecurityDescriptor = New CSecurityDescriptor(abBytes)
        RaiseEvent AuthorizePairTrader(abBytes, oSecurityDescriptor)
        mbAuthorizedPairTrader = oSecurityDescriptor.Authorized()

        For lIndex = 0 To (abBytes.Length - 1)
            abBytes(lIndex) = CByte(255 * Rnd())
        Next

        oSecurityDescriptor = New CSecurityDescriptor(abBytes)
        RaiseEvent AuthorizeDynamicTarget(abBytes, oSecurityDescriptor)
        mbAuthorizedDynamicTarget = oSecurityDescriptor.Authorized()

        For lIndex = 0 To (abBytes.Length - 1)
            abBytes(lIndex) = CByte(255 * Rnd())
        Next

        oSecurityDescriptor = New CSecurityDescriptor(abBytes)
        RaiseEvent AuthorizeProfitView(abBytes, oSecurityDescriptor)
        mbAuthorizedProfitView = oSecurityDescriptor.Authorized()

        For lIndex = 0 To (abBytes.Length - 1)
            abBytes(lIndex) = CByte(255 * Rnd())
        Next

        oSecurityDescriptor = New CSecurityDescriptor(abBytes)
        RaiseEvent AuthorizeRTM7(abBytes, oSecurityDescriptor)
        mbAuthorizedRTM7 = oSecurityDescriptor.Authorized()

        For lIndex = 0 To (abBytes.Length - 1)
            abBytes(lIndex) = CByte(255 * Rnd())
        Next

        oSecurityDescriptor = New CSecurityDescriptor(abBytes)
        RaiseEvent AuthorizeRTX3(abBytes, oSecurityDescriptor)
        mbAuthorizedRTX3 = oSecurityDescriptor.Authorized()

        For lIndex = 0 To (abBytes.Length - 1)
            abBytes(lIndex) = CByte(255 * Rnd())
        Next

        oSecurityDescriptor = New CSecurityDescriptor(abBytes)
        RaiseEvent AuthorizeSeasonality2(abBytes, oSecurityDescriptor)
        mbAuthorizedSeasonality2 = oSecurityDescriptor.Authorized()

        For lIndex = 0 To (abBytes.Length - 1)
            abBytes(lIndex) = CByte(255 * Rnd())
        Next

        oSecurityDescriptor = New CSecurityDescriptor(abBytes)
        RaiseEvent AuthorizeStrategyWizard3(abBytes, oSecurityDescriptor)
        mbAuthorizedStrategyWizard3 = oSecurityDescriptor.Authorized()

        For lIndex = 0 To (abBytes.Length - 1)
            abBytes(lIndex) = CByte(255 * Rnd())
        Next

        oSecurityDescriptor = New CSecurityDescriptor(abBytes)
        RaiseEvent AuthorizeStrategyWizard4(abBytes, oSecurityDescriptor)
        mbAuthorizedStrategyWizard4 = oSecurityDescriptor.Authorized()

        For lIndex = 0 To (abBytes.Length - 1)
            abBytes(lIndex) = CByte(255 * Rnd())
        Next

        oSecurityDescriptor = New CSecurityDescriptor(abBytes)
        RaiseEvent AuthorizeStrategyWizard5(abBytes, oSecurityDescriptor)
        mbAuthorizedStrategyWizard5 = oSecurityDescriptor.Authorized()

        For lIndex = 0 To (abBytes.Length - 1)
            abBytes(lIndex) = CByte(255 * Rnd())
        Next

        oSecurityDescriptor = New CSecurityDescriptor(abBytes)
        RaiseEvent AuthorizeTradeThrottle(abBytes, oSecurityDescriptor)
        mbAuthorizedTradeThrottle = oSecurityDescriptor.Authorized()

        For lIndex = 0 To (abBytes.Length - 1)
            abBytes(lIndex) = CByte(255 * Rnd())
        Next

        oSecurityDescriptor = New CSecurityDescriptor(abBytes)
        RaiseEvent AuthorizeMVX15(abBytes, oSecurityDescriptor)
        mbAuthorizedMVX15 = oSecurityDescriptor.Authorized()

        For lIndex = 0 To (abBytes.Length - 1)
            abBytes(lIndex) = CByte(255 * Rnd())
        Next

        oSecurityDescriptor = New CSecurityDescriptor(abBytes)
        RaiseEvent AuthorizeXLS19(abBytes, oSecurityDescriptor)
        mbAuthorizedXLS19 = oSecurityDescriptor.Authorized()

        For lIndex = 0 To (abBytes.Length - 1)
            abBytes(lIndex) = CByte(255 * Rnd())
        Next

        oSecurityDescriptor = New CSecurityDescriptor(abBytes)
        RaiseEvent AuthorizeVelroniaRSI(abBytes, oSecurityDescriptor)
        mbAuthorizedVelroniaRSI = oSecurityDescriptor.Authorized()

        For lIndex = 0 To (abBytes.Length - 1)
            abBytes(lIndex) = CByte(255 * Rnd())
        Next

        oSecurityDescriptor = New CSecurityDescriptor(abBytes)
        RaiseEvent AuthorizeMarketVision(abBytes, oSecurityDescriptor)
        mbAuthorizedMarketVision = oSecurityDescriptor.Authorized()

        For lIndex = 0 To (abBytes.Length - 1)
            abBytes(lIndex) = CByte(255 * Rnd())
        Next

        oSecurityDescriptor = New CSecurityDescriptor(abBytes)
        RaiseEvent AuthorizeAllIndicators(abBytes, oSecurityDescriptor)
        ' AllIndicators is a check of its own with its own flag. Nothing in this method combines
        ' it with the individual indicator flags around it.
        mbAuthorizedAllIndicators = oSecurityDescriptor.Authorized()

        For lIndex = 0 To (abBytes.Length - 1)
            abBytes(lIndex) = CByte(255 * Rnd())
        Next

        oSecurityDescriptor = New CSecurityDescriptor(abBytes)
        RaiseEvent AuthorizeVT125EOD(abBytes, oSecurityDescriptor)
        ' The three VT125 variants are checked in the order EOD, RT, PRO, each with its own random
        ' bytes and its own field.
        mbAuthorizedVT125EOD = oSecurityDescriptor.Authorized()

        For lIndex = 0 To (abBytes.Length - 1)
            abBytes(lIndex) = CByte(255 * Rnd())
        Next

        oSecurityDescriptor = New CSecurityDescriptor(abBytes)
        RaiseEvent AuthorizeVT125RT(abBytes, oSecurityDescriptor)
        mbAuthorizedVT125RT = oSecurityDescriptor.Authorized()

        For lIndex = 0 To (abBytes.Length - 1)
            abBytes(lIndex) = CByte(255 * Rnd())
        Next

        oSecurityDescriptor = New CSecurityDescriptor(abBytes)
        RaiseEvent AuthorizeVT125PRO(abBytes, oSecurityDescriptor)
        mbAuthorizedVT125PRO = oSecurityDescriptor.Authorized()

        For lIndex = 0 To (abBytes.Length - 1)
            abBytes(lIndex) = CByte(255 * Rnd())
        Next

        oSecurityDescriptor = New CSecurityDescriptor(abBytes)
        ' This is the final module check. Its flag is assigned before mbInitialized, so by the
        ' time mbInitialized becomes True every flag in this method has been written.
        RaiseEvent AuthorizeRecurring(abBytes, oSecurityDescriptor)
        mbAuthorizedRecurring = oSecurityDescriptor.Authorized()

        ' This is set last, so it becomes True only when every earlier step, including every event
        ' handler, has returned without an exception. If any step throws, it keeps whatever value
        ' it had before.
        mbInitialized = True

    End Sub

End Class
