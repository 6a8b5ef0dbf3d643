' Declares the state and the notifications of a COM-exposed class, split with the Partial keyword
' so its logic can sit in other declarations of the same class. Option Strict Off allows late
' binding and implicit narrowing conversions throughout this part. The class holds a path string,
' a long set of Boolean flags, a Boolean array indexed by system, and an initialization flag. It
' also declares events that subscribers can handle. Every field starts at its default value until
' other members of the class assign it.
Option Strict Off
Option Explicit On
<ComClass("53524479-78EF-40CB-BD9C-47DFA60398DC", "6DA50EBF-73AF-4E68-90F6-CD78D0E161CC", "B7DCF7E8-F49D-443E-9532-D3AA675B2648")>
Partial Public Class CSecurity

    ''' <summary>
    ''' Only code inside this class can raise this event, and the delegate type fixes the handler
    ''' signature. The third GUID in the ComClass attribute identifies the event interface through
    ''' which COM clients receive it.
    ''' </summary>
    Event UpdateSystemsAuthorization As UpdateSystemsAuthorizationEventHandler

    Event AuthorizeSystem As AuthorizeSystemEventHandler

    ''' <summary>
    ''' Each event below is multicast. When one is raised, every subscribed handler runs in turn,
    ''' and raising it with no subscribers does nothing.
    ''' </summary>
    Event AuthorizeAdvancedCycleTrader As AuthorizeAdvancedCycleTraderEventHandler
    Event AuthorizeARM2Stocks As AuthorizeARM2StocksEventHandler
    Event AuthorizeARM2Futures As AuthorizeARM2FuturesEventHandler
    Event AuthorizeARM2Funds As AuthorizeARM2FundsEventHandler
    Event AuthorizeARM3Stocks As AuthorizeARM3StocksEventHandler
    Event AuthorizeARM3Futures As AuthorizeARM3FuturesEventHandler
    Event AuthorizeARM3Funds As AuthorizeARM3FundsEventHandler
    Event AuthorizeMarketVision As AuthorizeMarketVisionEventHandler
    Event AuthorizeAllIndicators As AuthorizeAllIndicatorsEventHandler
    Event AuthorizeStrategyWizard5 As AuthorizeStrategyWizard5EventHandler
    Event AuthorizeVT125EOD As AuthorizeVT125EODEventHandler
    Event AuthorizeVT125RT As AuthorizeVT125RTEventHandler
    Event AuthorizeVT125PRO As AuthorizeVT125PROEventHandler

    ''' <summary>
    ''' This is Nothing until something assigns it, so any reader must handle Nothing.
    ''' </summary>
    Private msPath As String

    ''' <summary>
    ''' Boolean fields start False when the object is constructed, so every flag in this block reads
    ''' False until code in the class sets it.
    ''' </summary>
    Private mbOTXpress As Boolean
    Private mbXPS As Boolean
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

    ''' <summary>
    ''' Like the block above, these flags start False. They share names with several events declared
    ''' earlier, but no link between a flag and its event is shown.
    ''' </summary>
    Private mbAuthorizedMVX15 As Boolean
    Private mbAuthorizedXLS19 As Boolean
    Private mbAuthorizedVelroniaRSI As Boolean
    Private mbAuthorizedMarketVision As Boolean
    Private mbAuthorizedAllIndicators As Boolean
    Private mbAuthorizedVT125EOD As Boolean
    Private mbAuthorizedVT125RT As Boolean
    Private mbAuthorizedVT125PRO As Boolean

    ''' <summary>
    ''' Declared without bounds, so the array is Nothing until ReDim or an assignment sizes it, and
    ''' indexing it first throws NullReferenceException. ReDim without Preserve resets every element
    ''' to False.
    ''' </summary>
    Private mabSystemAuthorized() As Boolean

    ''' <summary>
    ''' Starts False on construction, so the class reads as not initialized until code sets this
    ''' flag.
    ''' </summary>
    Private mbInitialized As Boolean

End Class
