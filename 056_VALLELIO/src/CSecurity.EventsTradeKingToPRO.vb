' Declares authorization events, each typed by its own delegate, which outside code subscribes to
' with AddHandler; VB lets only code of CSecurity fire them with RaiseEvent.
Partial Public Class CSecurity
    ''' <summary>
    ''' A handler must match this event's delegate signature, and RaiseEvent with no subscribers
    ''' does nothing.
    ''' </summary>
    Public Event AuthorizeTradeKing As AuthorizeTradeKingEventHandler
    Public Event AuthorizeHotStrategyFinder As AuthorizeHotStrategyFinderEventHandler
    Public Event AuthorizeITS As AuthorizeITSEventHandler
    Public Event AuthorizeMoneyZone As AuthorizeMoneyZoneEventHandler
    Public Event AuthorizeMoneyZone2 As AuthorizeMoneyZone2EventHandler
    Public Event AuthorizeDalrizaInternal As AuthorizeDalrizaInternalEventHandler
    ''' <summary>
    ''' Numbered variants are separate events with separate subscriber lists, so handling one never
    ''' handles another.
    ''' </summary>
    Public Event AuthorizeNSP31 As AuthorizeNSP31EventHandler
    Public Event AuthorizeNSP33 As AuthorizeNSP33EventHandler
    Public Event AuthorizeNSP35 As AuthorizeNSP35EventHandler
    Public Event AuthorizeNSP41 As AuthorizeNSP41EventHandler
    Public Event AuthorizeOmniFunds As AuthorizeOmniFundsEventHandler
    Public Event AuthorizeTradeEqualizer As AuthorizeTradeEqualizerEventHandler
    Public Event AuthorizeOptionsModule As AuthorizeOptionsModuleEventHandler
    Public Event AuthorizeOptionsModule2 As AuthorizeOptionsModule2EventHandler
    Public Event AuthorizeOptionsModule3 As AuthorizeOptionsModule3EventHandler
    Public Event AuthorizeOptionsModule4 As AuthorizeOptionsModule4EventHandler
    Public Event AuthorizeOptionsModule5 As AuthorizeOptionsModule5EventHandler
    Public Event AuthorizeOptionsModule6 As AuthorizeOptionsModule6EventHandler
    Public Event AuthorizePairTrader As AuthorizePairTraderEventHandler
    Public Event AuthorizePatternRecognition As AuthorizePatternRecognitionEventHandler
    ''' <summary>
    ''' Handlers run synchronously on the raising thread, in the order they were added.
    ''' </summary>
    Public Event AuthorizePRO As AuthorizePROEventHandler
End Class
