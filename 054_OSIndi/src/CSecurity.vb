' Exposes a class to COM under fixed class, interface and event identifiers, and holds licensing
' state in it. Each named feature or module has one Boolean flag, and per-system flags are kept in
' an array. A path string and an initialization flag sit beside them. Three events let COM clients
' and .NET handlers react when authorization is updated or requested. Every flag starts False, so
' a feature reads as unauthorized until code sets it.
<ComClass("06066C07-5E17-4F49-B268-9371E25590AC", "4064725D-96EB-4811-84FD-FBC798189957", "50580D7C-31C8-43CE-BEEC-24C7B311F3A0")> _
Partial Public Class CSecurity

#Region " Class Data "

   ''' <summary>
   ''' Starts as Nothing, not an empty string, until something assigns it.
   ''' </summary>
   Private msPath As String

   Private mbOTXpress As Boolean 'True if OTXpress authorized
   Private mbXPS As Boolean 'True if XPS authorized

   ''' <summary>
   ''' Like every Boolean field here, these default to False. A feature counts as unauthorized until
   ''' its flag is explicitly set True.
   ''' </summary>
   Private mbAuthorizedFutures As Boolean
   Private mbAuthorizedRT As Boolean
   Private mbAuthorizedPRO As Boolean
   Private mbAuthorizedGXTrader As Boolean
   Private mbAuthorizedTradeKing As Boolean
   Private mbAuthorizedStrategyBuilder As Boolean
   Private mbAuthorizedPatterns As Boolean
   Private mbAuthorizedCPRM3 As Boolean
   Private mbAuthorizedCPRM4 As Boolean
   Private mbAuthorizedCPRM5 As Boolean
   Private mbAuthorizedAdvancedCycleTrader As Boolean
   Private mbAuthorizedARM2Stocks As Boolean
   Private mbAuthorizedARM2Futures As Boolean
   Private mbAuthorizedARM2Funds As Boolean
   Private mbAuthorizedARM3Stocks As Boolean
   Private mbAuthorizedARM3Futures As Boolean
   Private mbAuthorizedARM3Funds As Boolean
   Private mbAuthorizedARM4Stocks As Boolean
   Private mbAuthorizedARM4Futures As Boolean
   Private mbAuthorizedARM4Funds As Boolean
   Private mbAuthorizedATM3 As Boolean
   Private mbAuthorizedATM4 As Boolean
   Private mbAuthorizedDynamicTarget As Boolean
   Private mbAuthorizedGroupTrader As Boolean
   Private mbAuthorizedGroupTrader3 As Boolean
   Private mbAuthorizedGroupTrader4 As Boolean
   Private mbAuthorizedBrokerage As Boolean
   Private mbAuthorizedEliteTrader As Boolean
   Private mbAuthorizedETFrader As Boolean
   Private mbAuthorizedFuturesTradeCalculator As Boolean
   Private mbAuthorizedFOLIOfn As Boolean
   Private mbAuthorizedFulcrum As Boolean
   Private mbAuthorizedFulcrumBlock As Boolean
   Private mbAuthorizedHotStrategyFinder As Boolean
   Private mbAuthorizedITS As Boolean
   Private mbAuthorizedMoneyZone As Boolean
   Private mbAuthorizedMoneyZone2 As Boolean
   Private mbAuthorizedDalrizaInternal As Boolean
   Private mbAuthorizedNSP31 As Boolean
   Private mbAuthorizedNSP33 As Boolean
   Private mbAuthorizedNSP35 As Boolean
   Private mbAuthorizedNSP41 As Boolean
   Private mbAuthorizedOmniFunds As Boolean
   Private mbAuthorizedTradeEqualizer As Boolean
   Private mbAuthorizedOptionsModule As Boolean
   Private mbAuthorizedOptionsModule2 As Boolean
   Private mbAuthorizedOptionsModule3 As Boolean
   Private mbAuthorizedOptionsModule4 As Boolean
   Private mbAuthorizedOptionsModule5 As Boolean
   Private mbAuthorizedOptionsModule6 As Boolean
   Private mbAuthorizedPairTrader As Boolean
   Private mbAuthorizedProfitView As Boolean
   Private mbAuthorizedRecurring As Boolean

   ''' <summary>
   ''' These continue the per-feature flags. Each is independent of the others, so setting one
   ''' grants nothing else.
   ''' </summary>
   Private mbAuthorizedRTM7 As Boolean
   Private mbAuthorizedRTX3 As Boolean
   Private mbAuthorizedSeasonality As Boolean
   Private mbAuthorizedSeasonality2 As Boolean
   Private mbAuthorizedStrategyWizard3 As Boolean
   Private mbAuthorizedStrategyWizard4 As Boolean
   Private mbAuthorizedStrategyWizard5 As Boolean
   Private mbAuthorizedTradeOnAdvancedChartTypes As Boolean
   Private mbAuthorizedTradeScope As Boolean
   Private mbAuthorizedTradeScope2 As Boolean
   Private mbAuthorizedTradeProcessorClient As Boolean
   Private mbAuthorizedTradeProcessorServer As Boolean
   Private mbAuthorizedTradeThrottle As Boolean
   Private mbAuthorizedMVX15 As Boolean
   Private mbAuthorizedXLS19 As Boolean
   Private mbAuthorizedVelroniaRSI As Boolean
   Private mbAuthorizedMarketVision As Boolean
   ''' <summary>
   ''' Only a separate flag. Nothing in these fields makes it imply the individual indicator flags
   ''' are True.
   ''' </summary>
   Private mbAuthorizedAllIndicators As Boolean

   ''' <summary>
   ''' The three VT125 variants are tracked separately, so each must be set on its own.
   ''' </summary>
   Private mbAuthorizedVT125EOD As Boolean
   Private mbAuthorizedVT125RT As Boolean
   Private mbAuthorizedVT125PRO As Boolean

   ''' <summary>
   ''' The array is declared without bounds and stays Nothing until it is dimensioned. Reading an
   ''' element before that throws a NullReferenceException.
   ''' </summary>
   Private mabSystemAuthorized() As Boolean

   ''' <summary>
   ''' Starts False. It can record whether the authorization state has been filled in.
   ''' </summary>
   Private mbInitialized As Boolean

#End Region

#Region " Events "

   ''' <summary>
   ''' The third ComClass identifier names the event interface, which is how COM clients can
   ''' subscribe to this event and the two below.
   ''' </summary>
   Public Event UpdateSystemsAuthorization As UpdateSystemsAuthorizationEventHandler

   Public Event AuthorizeSystem As AuthorizeSystemEventHandler

   Public Event AuthorizeAdvancedCycleTrader As AuthorizeAdvancedCycleTraderEventHandler

#End Region

End Class
