' Declares a set of public events on the partial class CSecurity, each typed by its own delegate,
' so handler signatures are fixed by those delegates; Option Strict Off in this file allows late
' binding and implicit narrowing conversions.
Option Strict Off
Option Explicit On

Partial Public Class CSecurity

    ''' <summary>
    ''' Until a handler is attached, an event has no delegate behind it, and in VB a RaiseEvent with
    ''' no subscribers does nothing, so raising these events needs no null check.
    ''' </summary>
    Public Event AuthorizeFutures As AuthorizeFuturesEventHandler

    Public Event AuthorizeFuturesTradeCalculator As AuthorizeFuturesTradeCalculatorEventHandler

    Public Event AuthorizeGroupTrader As AuthorizeGroupTraderEventHandler

    Public Event AuthorizeGroupTrader3 As AuthorizeGroupTrader3EventHandler

    Public Event AuthorizeGroupTrader4 As AuthorizeGroupTrader4EventHandler

    Public Event AuthorizeGXTrader As AuthorizeGXTraderEventHandler

    Public Event AuthorizeTradeKing As AuthorizeTradeKingEventHandler

    Public Event AuthorizeHotStrategyFinder As AuthorizeHotStrategyFinderEventHandler

    Public Event AuthorizeITS As AuthorizeITSEventHandler

    Public Event AuthorizeMoneyZone As AuthorizeMoneyZoneEventHandler

    Public Event AuthorizeMoneyZone2 As AuthorizeMoneyZone2EventHandler

    Public Event AuthorizeDalrizaInternal As AuthorizeDalrizaInternalEventHandler

    Public Event AuthorizeNSP31 As AuthorizeNSP31EventHandler

    Public Event AuthorizeNSP33 As AuthorizeNSP33EventHandler

    Public Event AuthorizeNSP35 As AuthorizeNSP35EventHandler

    Public Event AuthorizeNSP41 As AuthorizeNSP41EventHandler

    Public Event AuthorizeOmniFunds As AuthorizeOmniFundsEventHandler

    Public Event AuthorizeTradeEqualizer As AuthorizeTradeEqualizerEventHandler

    Public Event AuthorizeOptionsModule As AuthorizeOptionsModuleEventHandler

    ''' <summary>
    ''' Only code inside CSecurity, in any of its partial files, can raise these events; outside
    ''' code can only subscribe, through WithEvents or AddHandler.
    ''' </summary>
    Public Event AuthorizeOptionsModule2 As AuthorizeOptionsModule2EventHandler

End Class
