' Declares twenty-one public authorization events on the partial CSecurity class, each bound to
' its own handler delegate type, so listeners can subscribe to each one separately and only code
' inside CSecurity can raise them.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.Win32
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic.FileIO

Partial Public Class CSecurity

    ''' <summary>
    ''' Handler signatures come from each delegate type rather than from these lines, and raising an
    ''' event that has no subscribers does nothing.
    ''' </summary>
    Public Event AuthorizeTradeKing As AuthorizeTradeKingEventHandler
    Public Event AuthorizeHotStrategyFinder As AuthorizeHotStrategyFinderEventHandler
    Public Event AuthorizeITS As AuthorizeITSEventHandler
    Public Event AuthorizeMoneyZone As AuthorizeMoneyZoneEventHandler
    ''' <summary>
    ''' Numbered variants are separate events, so a handler attached to one never receives the
    ''' others.
    ''' </summary>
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
    ''' OptionsModule2 through OptionsModule6 follow the same rule, and each needs its own
    ''' AddHandler or Handles clause.
    ''' </summary>
    Public Event AuthorizeOptionsModule2 As AuthorizeOptionsModule2EventHandler
    Public Event AuthorizeOptionsModule3 As AuthorizeOptionsModule3EventHandler
    Public Event AuthorizeOptionsModule4 As AuthorizeOptionsModule4EventHandler
    Public Event AuthorizeOptionsModule5 As AuthorizeOptionsModule5EventHandler
    Public Event AuthorizeOptionsModule6 As AuthorizeOptionsModule6EventHandler
    Public Event AuthorizePairTrader As AuthorizePairTraderEventHandler
    Public Event AuthorizePatternRecognition As AuthorizePatternRecognitionEventHandler
    Public Event AuthorizePRO As AuthorizePROEventHandler

End Class
