' Sets the class's per-feature authorization flags in one pass. Initialize first resets
' mabSystemAuthorized to a single True element and calls InitializeSystem once for each number in
' a fixed ascending list. It then runs the same steps for every feature flag: fill a 128-byte
' buffer with random bytes, wrap it in a new CSecurityDescriptor, raise that feature's Authorize
' event with both, and store what the descriptor's Authorized() reports once the handlers return.
' The four InitializeNSP calls fall in the middle of this sequence, after the FulcrumBlock flag.
' mbInitialized is set last, so it becomes True only when every earlier step has finished without
' throwing.
Imports OSUtility
Imports VB = Microsoft.VisualBasic

Partial Public Class CSecurity

  ''' <summary>
  ''' Friend, so only code in the same assembly can start this pass. A second call repeats every
  ''' step and overwrites each flag with the result of new events raised over new random buffers.
  ''' </summary>
  Friend Sub Initialize()
    ' Declared with upper bound 127, giving 128 bytes. The same array object is refilled before
    ' each event, so a handler that keeps the reference will see its contents replaced by the next
    ' fill.
    Dim abSID(127) As Byte
    ' Reassigned to a newly constructed descriptor before each event, so no event is handed the
    ' descriptor another event already received.
    Dim pSD As CSecurityDescriptor
    ' Shared by every fill loop. Each loop runs to abSID.Length - 1, so changing the bound on the
    ' declaration above changes the size of every buffer at once.
    Dim i As Integer


    ' ReDim without Preserve discards any earlier contents and leaves one element at index 0. That
    ' element is set True before any InitializeSystem call runs.
    ReDim mabSystemAuthorized(0)
    mabSystemAuthorized(0) = True
    ' 98 calls in total, in ascending order from 200 to 304. The numbers 216, 261 to 265 and 267
    ' are skipped, and each listed number is passed exactly once.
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
    ' 216 is skipped, so the run resumes at 217.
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
    ' The sequence jumps from 260 to 266 and then from 266 to 268, leaving 261 through 265 and 267
    ' without a call.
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
    InitializeSystem(304)

    ' Rnd returns a Single from 0 up to but not including 1, so multiplying by &HFF (255) yields a
    ' value from 0 to just under 255. The implicit narrowing to Byte then rounds it: 0.5 * 255 =
    ' 127.5 becomes 128 under banker's rounding, and 0.999 * 255 = 254.745 becomes 255, so every
    ' result fits in a byte.
    For i = 0 To abSID.Length - 1
      abSID(i) = VB.Rnd() * &HFF
    Next
    ' The descriptor is built from the freshly filled buffer, and the event that follows passes
    ' that same array alongside it. Handlers therefore receive the descriptor together with the
    ' exact bytes it was constructed from.
    pSD = New CSecurityDescriptor(abSID)
    ' RaiseEvent calls each attached handler in turn on this thread and returns only after all of
    ' them finish. With no handler attached nothing runs, and the flag takes whatever Authorized()
    ' reports for a descriptor no handler touched.
    RaiseEvent AuthorizeStrategyBuilder(abSID, pSD)
    ' Read only after the handlers return, so the stored flag reflects anything they did to pSD.
    ' Every block below uses the same fill, construct, raise and read sequence, each time with a
    ' different event and field.
    mbAuthorizedStrategyBuilder = pSD.Authorized()

    For i = 0 To abSID.Length - 1
      ' A new draw for each flag, so the bytes handed to one event are not reused for the next,
      ' although they come from the same Rnd sequence.
      abSID(i) = VB.Rnd() * &HFF
    Next
    pSD = New CSecurityDescriptor(abSID)
    RaiseEvent AuthorizePatternRecognition(abSID, pSD)
    mbAuthorizedPatterns = pSD.Authorized()

    For i = 0 To abSID.Length - 1
      abSID(i) = VB.Rnd() * &HFF
    Next
    pSD = New CSecurityDescriptor(abSID)
    RaiseEvent AuthorizeCPRM3(abSID, pSD)
    mbAuthorizedCPRM3 = pSD.Authorized()

    For i = 0 To abSID.Length - 1
      abSID(i) = VB.Rnd() * &HFF
    Next
    pSD = New CSecurityDescriptor(abSID)
    RaiseEvent AuthorizeCPRM4(abSID, pSD)
    mbAuthorizedCPRM4 = pSD.Authorized()

    For i = 0 To abSID.Length - 1
      abSID(i) = VB.Rnd() * &HFF
    Next
    pSD = New CSecurityDescriptor(abSID)
    RaiseEvent AuthorizeCPRM5(abSID, pSD)
    mbAuthorizedCPRM5 = pSD.Authorized()

    For i = 0 To abSID.Length - 1
      abSID(i) = VB.Rnd() * &HFF
    Next
    pSD = New CSecurityDescriptor(abSID)
    RaiseEvent AuthorizeAdvancedCycleTrader(abSID, pSD)
    mbAuthorizedAdvancedCycleTrader = pSD.Authorized()

    For i = 0 To abSID.Length - 1
      abSID(i) = VB.Rnd() * &HFF
    Next
    pSD = New CSecurityDescriptor(abSID)
    RaiseEvent AuthorizeARM2Stocks(abSID, pSD)
    mbAuthorizedARM2Stocks = pSD.Authorized()

    For i = 0 To abSID.Length - 1
      abSID(i) = VB.Rnd() * &HFF
    Next
    pSD = New CSecurityDescriptor(abSID)
    RaiseEvent AuthorizeARM2Futures(abSID, pSD)
    mbAuthorizedARM2Futures = pSD.Authorized()

    For i = 0 To abSID.Length - 1
      abSID(i) = VB.Rnd() * &HFF
    Next
    pSD = New CSecurityDescriptor(abSID)
    RaiseEvent AuthorizeARM2Funds(abSID, pSD)
    mbAuthorizedARM2Funds = pSD.Authorized()

    For i = 0 To abSID.Length - 1
      abSID(i) = VB.Rnd() * &HFF
    Next
    pSD = New CSecurityDescriptor(abSID)
    RaiseEvent AuthorizeARM3Stocks(abSID, pSD)
    mbAuthorizedARM3Stocks = pSD.Authorized()

    For i = 0 To abSID.Length - 1
      abSID(i) = VB.Rnd() * &HFF
    Next
    pSD = New CSecurityDescriptor(abSID)
    RaiseEvent AuthorizeARM3Futures(abSID, pSD)
    mbAuthorizedARM3Futures = pSD.Authorized()

    For i = 0 To abSID.Length - 1
      abSID(i) = VB.Rnd() * &HFF
    Next
    pSD = New CSecurityDescriptor(abSID)
    RaiseEvent AuthorizeARM3Funds(abSID, pSD)
    mbAuthorizedARM3Funds = pSD.Authorized()

    For i = 0 To abSID.Length - 1
      abSID(i) = VB.Rnd() * &HFF
    Next
    pSD = New CSecurityDescriptor(abSID)
    RaiseEvent AuthorizeARM4Stocks(abSID, pSD)
    mbAuthorizedARM4Stocks = pSD.Authorized()

    For i = 0 To abSID.Length - 1
      abSID(i) = VB.Rnd() * &HFF
    Next
    pSD = New CSecurityDescriptor(abSID)
    RaiseEvent AuthorizeARM4Futures(abSID, pSD)
    mbAuthorizedARM4Futures = pSD.Authorized()

    For i = 0 To abSID.Length - 1
      abSID(i) = VB.Rnd() * &HFF
    Next
    pSD = New CSecurityDescriptor(abSID)
    RaiseEvent AuthorizeARM4Funds(abSID, pSD)
    mbAuthorizedARM4Funds = pSD.Authorized()

    For i = 0 To abSID.Length - 1
      abSID(i) = VB.Rnd() * &HFF
    Next
    pSD = New CSecurityDescriptor(abSID)
    RaiseEvent AuthorizeXPress(abSID, pSD)
    ' mbOTXpress and mbXPS do not follow the mbAuthorized naming used by the other flags. Search
    ' for these exact names when tracing where the two results are used.
    mbOTXpress = pSD.Authorized()

    For i = 0 To abSID.Length - 1
      abSID(i) = VB.Rnd() * &HFF
    Next
    pSD = New CSecurityDescriptor(abSID)
    RaiseEvent AuthorizeXPS(abSID, pSD)
    mbXPS = pSD.Authorized()

    For i = 0 To abSID.Length - 1
      abSID(i) = VB.Rnd() * &HFF
    Next
    pSD = New CSecurityDescriptor(abSID)
    RaiseEvent AuthorizeFutures(abSID, pSD)
    ' Each block's result goes to exactly one field, and that field is assigned nowhere else in
    ' this method.
    mbAuthorizedFutures = pSD.Authorized()

    For i = 0 To abSID.Length - 1
      abSID(i) = VB.Rnd() * &HFF
    Next
    pSD = New CSecurityDescriptor(abSID)
    RaiseEvent AuthorizeRT(abSID, pSD)
    mbAuthorizedRT = pSD.Authorized()

    For i = 0 To abSID.Length - 1
      abSID(i) = VB.Rnd() * &HFF
    Next
    pSD = New CSecurityDescriptor(abSID)
    RaiseEvent AuthorizePRO(abSID, pSD)
    mbAuthorizedPRO = pSD.Authorized()

    For i = 0 To abSID.Length - 1
      abSID(i) = VB.Rnd() * &HFF
    Next
    pSD = New CSecurityDescriptor(abSID)
    RaiseEvent AuthorizeGXTrader(abSID, pSD)
    mbAuthorizedGXTrader = pSD.Authorized()

    For i = 0 To abSID.Length - 1
      abSID(i) = VB.Rnd() * &HFF
    Next
    pSD = New CSecurityDescriptor(abSID)
    RaiseEvent AuthorizeTradeKing(abSID, pSD)
    mbAuthorizedTradeKing = pSD.Authorized()

    For i = 0 To abSID.Length - 1
      abSID(i) = VB.Rnd() * &HFF
    Next
    pSD = New CSecurityDescriptor(abSID)
    RaiseEvent AuthorizeGroupTrader(abSID, pSD)
    mbAuthorizedGroupTrader = pSD.Authorized()

    For i = 0 To abSID.Length - 1
      abSID(i) = VB.Rnd() * &HFF
    Next
    pSD = New CSecurityDescriptor(abSID)
    RaiseEvent AuthorizeGroupTrader3(abSID, pSD)
    mbAuthorizedGroupTrader3 = pSD.Authorized()

    For i = 0 To abSID.Length - 1
      abSID(i) = VB.Rnd() * &HFF
    Next
    pSD = New CSecurityDescriptor(abSID)
    RaiseEvent AuthorizeGroupTrader4(abSID, pSD)
    mbAuthorizedGroupTrader4 = pSD.Authorized()

    For i = 0 To abSID.Length - 1
      abSID(i) = VB.Rnd() * &HFF
    Next
    pSD = New CSecurityDescriptor(abSID)
    RaiseEvent AuthorizeBrokerage(abSID, pSD)
    mbAuthorizedBrokerage = pSD.Authorized()

    For i = 0 To abSID.Length - 1
      abSID(i) = VB.Rnd() * &HFF
    Next
    pSD = New CSecurityDescriptor(abSID)
    RaiseEvent AuthorizeFuturesTradeCalculator(abSID, pSD)
    ' Events are raised strictly in this order, so a handler for one feature always runs after the
    ' handlers for every feature listed above it.
    mbAuthorizedFuturesTradeCalculator = pSD.Authorized()

    For i = 0 To abSID.Length - 1
      abSID(i) = VB.Rnd() * &HFF
    Next
    pSD = New CSecurityDescriptor(abSID)
    RaiseEvent AuthorizeTradeScope(abSID, pSD)
    mbAuthorizedTradeScope = pSD.Authorized()

    For i = 0 To abSID.Length - 1
      abSID(i) = VB.Rnd() * &HFF
    Next
    pSD = New CSecurityDescriptor(abSID)
    RaiseEvent AuthorizeTradeScope2(abSID, pSD)
    mbAuthorizedTradeScope2 = pSD.Authorized()

    For i = 0 To abSID.Length - 1
      abSID(i) = VB.Rnd() * &HFF
    Next
    pSD = New CSecurityDescriptor(abSID)
    RaiseEvent AuthorizeTradeAdvancedChartTypes(abSID, pSD)
    ' The event is AuthorizeTradeAdvancedChartTypes, but its result is stored in
    ' mbAuthorizedTradeOnAdvancedChartTypes. Event and field names do not always match, so go by
    ' the pairing written here.
    mbAuthorizedTradeOnAdvancedChartTypes = pSD.Authorized()

    For i = 0 To abSID.Length - 1
      abSID(i) = VB.Rnd() * &HFF
    Next
    pSD = New CSecurityDescriptor(abSID)
    RaiseEvent AuthorizeTradeProcessorClient(abSID, pSD)
    mbAuthorizedTradeProcessorClient = pSD.Authorized()

    For i = 0 To abSID.Length - 1
      abSID(i) = VB.Rnd() * &HFF
    Next
    pSD = New CSecurityDescriptor(abSID)
    RaiseEvent AuthorizeTradeProcessorServer(abSID, pSD)
    mbAuthorizedTradeProcessorServer = pSD.Authorized()

    For i = 0 To abSID.Length - 1
      abSID(i) = VB.Rnd() * &HFF
    Next
    pSD = New CSecurityDescriptor(abSID)
    RaiseEvent AuthorizeEliteTrader(abSID, pSD)
    mbAuthorizedEliteTrader = pSD.Authorized()

    For i = 0 To abSID.Length - 1
      abSID(i) = VB.Rnd() * &HFF
    Next
    pSD = New CSecurityDescriptor(abSID)
    RaiseEvent AuthorizeETFTrader(abSID, pSD)
    ' The result of AuthorizeETFTrader goes to the field spelled mbAuthorizedETFrader, so
    ' references to the flag must use that spelling.
    mbAuthorizedETFrader = pSD.Authorized()

    For i = 0 To abSID.Length - 1
      abSID(i) = VB.Rnd() * &HFF
    Next
    pSD = New CSecurityDescriptor(abSID)
    RaiseEvent AuthorizeFOLIOfn(abSID, pSD)
    mbAuthorizedFOLIOfn = pSD.Authorized()

    For i = 0 To abSID.Length - 1
      abSID(i) = VB.Rnd() * &HFF
    Next
    pSD = New CSecurityDescriptor(abSID)
    RaiseEvent AuthorizeFulcrum(abSID, pSD)
    mbAuthorizedFulcrum = pSD.Authorized()

    For i = 0 To abSID.Length - 1
      abSID(i) = VB.Rnd() * &HFF
    Next
    pSD = New CSecurityDescriptor(abSID)
    RaiseEvent AuthorizeFulcrumBlock(abSID, pSD)
    ' This is the last flag set before the four InitializeNSP calls. Anything those calls read
    ' from the flags above already sees this pass's values, while flags from HotStrategyFinder
    ' onward still hold their earlier values.
    mbAuthorizedFulcrumBlock = pSD.Authorized()
    ' These four calls sit between two random fills. Any Rnd use inside them would advance the
    ' shared sequence and change the bytes drawn for every later buffer.
    InitializeNSP31()
    InitializeNSP33()
    InitializeNSP35()
    InitializeNSP41()

    For i = 0 To abSID.Length - 1
      ' Drawing resumes here after the InitializeNSP calls, with the same 128-byte buffer and the
      ' same steps as before.
      abSID(i) = VB.Rnd() * &HFF
    Next
    pSD = New CSecurityDescriptor(abSID)
    RaiseEvent AuthorizeHotStrategyFinder(abSID, pSD)
    mbAuthorizedHotStrategyFinder = pSD.Authorized()

    For i = 0 To abSID.Length - 1
      abSID(i) = VB.Rnd() * &HFF
    Next
    pSD = New CSecurityDescriptor(abSID)
    ' The event and field pairing continues one to one through the rest of the method.
    RaiseEvent AuthorizeITS(abSID, pSD)
    mbAuthorizedITS = pSD.Authorized()

    For i = 0 To abSID.Length - 1
      abSID(i) = VB.Rnd() * &HFF
    Next
    pSD = New CSecurityDescriptor(abSID)
    RaiseEvent AuthorizeATM3(abSID, pSD)
    mbAuthorizedATM3 = pSD.Authorized()

    For i = 0 To abSID.Length - 1
      abSID(i) = VB.Rnd() * &HFF
    Next
    pSD = New CSecurityDescriptor(abSID)
    RaiseEvent AuthorizeATM4(abSID, pSD)
    mbAuthorizedATM4 = pSD.Authorized()

    For i = 0 To abSID.Length - 1
      abSID(i) = VB.Rnd() * &HFF
    Next
    pSD = New CSecurityDescriptor(abSID)
    RaiseEvent AuthorizeSeasonality(abSID, pSD)
    mbAuthorizedSeasonality = pSD.Authorized()

    For i = 0 To abSID.Length - 1
      abSID(i) = VB.Rnd() * &HFF
    Next
    pSD = New CSecurityDescriptor(abSID)
    RaiseEvent AuthorizeMoneyZone(abSID, pSD)
    mbAuthorizedMoneyZone = pSD.Authorized()

    For i = 0 To abSID.Length - 1
      abSID(i) = VB.Rnd() * &HFF
    Next
    pSD = New CSecurityDescriptor(abSID)
    RaiseEvent AuthorizeMoneyZone2(abSID, pSD)
    mbAuthorizedMoneyZone2 = pSD.Authorized()

    For i = 0 To abSID.Length - 1
      abSID(i) = VB.Rnd() * &HFF
    Next
    pSD = New CSecurityDescriptor(abSID)
    RaiseEvent AuthorizeOmniFunds(abSID, pSD)
    mbAuthorizedOmniFunds = pSD.Authorized()

    For i = 0 To abSID.Length - 1
      abSID(i) = VB.Rnd() * &HFF
    Next
    pSD = New CSecurityDescriptor(abSID)
    RaiseEvent AuthorizeTradeEqualizer(abSID, pSD)
    mbAuthorizedTradeEqualizer = pSD.Authorized()

    For i = 0 To abSID.Length - 1
      abSID(i) = VB.Rnd() * &HFF
    Next
    pSD = New CSecurityDescriptor(abSID)
    RaiseEvent AuthorizeOptionsModule(abSID, pSD)
    ' The options modules are checked one event at a time, from OptionsModule up to
    ' OptionsModule6, and each writes its own flag. A handler for one numbered event has no effect
    ' on the others' fields.
    mbAuthorizedOptionsModule = pSD.Authorized()

    For i = 0 To abSID.Length - 1
      abSID(i) = VB.Rnd() * &HFF
    Next
    pSD = New CSecurityDescriptor(abSID)
    RaiseEvent AuthorizeOptionsModule2(abSID, pSD)
    mbAuthorizedOptionsModule2 = pSD.Authorized()

    For i = 0 To abSID.Length - 1
      abSID(i) = VB.Rnd() * &HFF
    Next
    pSD = New CSecurityDescriptor(abSID)
    RaiseEvent AuthorizeOptionsModule3(abSID, pSD)
    mbAuthorizedOptionsModule3 = pSD.Authorized()

    For i = 0 To abSID.Length - 1
      abSID(i) = VB.Rnd() * &HFF
    Next
    pSD = New CSecurityDescriptor(abSID)
    RaiseEvent AuthorizeOptionsModule4(abSID, pSD)
    mbAuthorizedOptionsModule4 = pSD.Authorized()

    For i = 0 To abSID.Length - 1
      abSID(i) = VB.Rnd() * &HFF
    Next
    pSD = New CSecurityDescriptor(abSID)
    RaiseEvent AuthorizeOptionsModule5(abSID, pSD)
    mbAuthorizedOptionsModule5 = pSD.Authorized()

    For i = 0 To abSID.Length - 1
      abSID(i) = VB.Rnd() * &HFF
    Next
    pSD = New CSecurityDescriptor(abSID)
    RaiseEvent AuthorizeOptionsModule6(abSID, pSD)
    mbAuthorizedOptionsModule6 = pSD.Authorized()

    For i = 0 To abSID.Length - 1
      abSID(i) = VB.Rnd() * &HFF
    Next
    pSD = New CSecurityDescriptor(abSID)
    RaiseEvent AuthorizeDalrizaInternal(abSID, pSD)
    ' Follows the same steps as every other block: a fresh buffer, a new descriptor, one event,
    ' and one field read from Authorized().
    mbAuthorizedDalrizaInternal = pSD.Authorized()

    For i = 0 To abSID.Length - 1
      abSID(i) = VB.Rnd() * &HFF
    Next
    pSD = New CSecurityDescriptor(abSID)
    RaiseEvent AuthorizePairTrader(abSID, pSD)
    mbAuthorizedPairTrader = pSD.Authorized()

    For i = 0 To abSID.Length - 1
      abSID(i) = VB.Rnd() * &HFF
    Next
    pSD = New CSecurityDescriptor(abSID)
    RaiseEvent AuthorizeDynamicTarget(abSID, pSD)
    mbAuthorizedDynamicTarget = pSD.Authorized()

    For i = 0 To abSID.Length - 1
      abSID(i) = VB.Rnd() * &HFF
    Next
    pSD = New CSecurityDescriptor(abSID)
    RaiseEvent AuthorizeProfitView(abSID, pSD)
    mbAuthorizedProfitView = pSD.Authorized()

    For i = 0 To abSID.Length - 1
      abSID(i) = VB.Rnd() * &HFF
    Next
    pSD = New CSecurityDescriptor(abSID)
    RaiseEvent AuthorizeRTM7(abSID, pSD)
    mbAuthorizedRTM7 = pSD.Authorized()

    For i = 0 To abSID.Length - 1
      abSID(i) = VB.Rnd() * &HFF
    Next
    pSD = New CSecurityDescriptor(abSID)
    RaiseEvent AuthorizeRTX3(abSID, pSD)
    mbAuthorizedRTX3 = pSD.Authorized()

    For i = 0 To abSID.Length - 1
      abSID(i) = VB.Rnd() * &HFF
    Next
    pSD = New CSecurityDescriptor(abSID)
    RaiseEvent AuthorizeSeasonality2(abSID, pSD)
    mbAuthorizedSeasonality2 = pSD.Authorized()

    For i = 0 To abSID.Length - 1
      abSID(i) = VB.Rnd() * &HFF
    Next
    pSD = New CSecurityDescriptor(abSID)
    RaiseEvent AuthorizeStrategyWizard3(abSID, pSD)
    ' StrategyWizard3, 4 and 5 each get a separate event and flag, so enabling one does not set
    ' the others.
    mbAuthorizedStrategyWizard3 = pSD.Authorized()

    For i = 0 To abSID.Length - 1
      abSID(i) = VB.Rnd() * &HFF
    Next
    pSD = New CSecurityDescriptor(abSID)
    RaiseEvent AuthorizeStrategyWizard4(abSID, pSD)
    mbAuthorizedStrategyWizard4 = pSD.Authorized()

    For i = 0 To abSID.Length - 1
      abSID(i) = VB.Rnd() * &HFF
    Next
    pSD = New CSecurityDescriptor(abSID)
    RaiseEvent AuthorizeStrategyWizard5(abSID, pSD)
    mbAuthorizedStrategyWizard5 = pSD.Authorized()

    For i = 0 To abSID.Length - 1
      abSID(i) = VB.Rnd() * &HFF
    Next
    pSD = New CSecurityDescriptor(abSID)
    RaiseEvent AuthorizeTradeThrottle(abSID, pSD)
    mbAuthorizedTradeThrottle = pSD.Authorized()

    For i = 0 To abSID.Length - 1
      abSID(i) = VB.Rnd() * &HFF
    Next
    pSD = New CSecurityDescriptor(abSID)
    RaiseEvent AuthorizeMVX15(abSID, pSD)
    mbAuthorizedMVX15 = pSD.Authorized()

    For i = 0 To abSID.Length - 1
      abSID(i) = VB.Rnd() * &HFF
    Next
    pSD = New CSecurityDescriptor(abSID)
    RaiseEvent AuthorizeXLS19(abSID, pSD)
    ' Raised after AuthorizeMVX15 and before AuthorizeVelroniaRSI.
    mbAuthorizedXLS19 = pSD.Authorized()

    For i = 0 To abSID.Length - 1
      abSID(i) = VB.Rnd() * &HFF
    Next
    pSD = New CSecurityDescriptor(abSID)
    RaiseEvent AuthorizeVelroniaRSI(abSID, pSD)
    mbAuthorizedVelroniaRSI = pSD.Authorized()

    For i = 0 To abSID.Length - 1
      abSID(i) = VB.Rnd() * &HFF
    Next
    pSD = New CSecurityDescriptor(abSID)
    RaiseEvent AuthorizeMarketVision(abSID, pSD)
    mbAuthorizedMarketVision = pSD.Authorized()

    For i = 0 To abSID.Length - 1
      abSID(i) = VB.Rnd() * &HFF
    Next
    pSD = New CSecurityDescriptor(abSID)
    RaiseEvent AuthorizeAllIndicators(abSID, pSD)
    ' The result is stored as its own flag. Nothing here combines it with or sets the other
    ' indicator-related flags.
    mbAuthorizedAllIndicators = pSD.Authorized()

    For i = 0 To abSID.Length - 1
      abSID(i) = VB.Rnd() * &HFF
    Next
    pSD = New CSecurityDescriptor(abSID)
    RaiseEvent AuthorizeVT125EOD(abSID, pSD)
    mbAuthorizedVT125EOD = pSD.Authorized()

    For i = 0 To abSID.Length - 1
      abSID(i) = VB.Rnd() * &HFF
    Next
    pSD = New CSecurityDescriptor(abSID)
    RaiseEvent AuthorizeVT125RT(abSID, pSD)
    ' The three VT125 events are raised in sequence (EOD, RT, PRO), and each result lands in its
    ' own field.
    mbAuthorizedVT125RT = pSD.Authorized()

    For i = 0 To abSID.Length - 1
      abSID(i) = VB.Rnd() * &HFF
    Next
    pSD = New CSecurityDescriptor(abSID)
    RaiseEvent AuthorizeVT125PRO(abSID, pSD)
    mbAuthorizedVT125PRO = pSD.Authorized()

    For i = 0 To abSID.Length - 1
      abSID(i) = VB.Rnd() * &HFF
    Next
    pSD = New CSecurityDescriptor(abSID)
    RaiseEvent AuthorizeRecurring(abSID, pSD)
    ' The last flag in the sequence. Any new feature added below it will see every flag above
    ' already assigned for this pass.
    mbAuthorizedRecurring = pSD.Authorized()

    ' Set only after every flag has been stored. If any handler, constructor or initializer above
    ' throws, this line is never reached and mbInitialized keeps its previous value. In that case
    ' the flags assigned before the throw keep their new values, while the later ones keep their
    ' old values.
    mbInitialized = True
  End Sub
End Class
