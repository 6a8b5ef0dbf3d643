' Holds the authorization state of a COM-visible partial class. Events report authorization
' results to outside handlers, and private fields hold the state that the class's own code reads
' and sets: one Boolean flag per feature or product variant, a path string, an initialization flag
' and a per-system Boolean array. Under Visual Basic rules each Boolean field starts as False and
' each String or array field starts as Nothing, so every flag reads False until some code in the
' class assigns it.
#Region "Imports"

Imports System
Imports System.Drawing
Imports System.Data.OleDb
Imports CrystalDecisions
Imports CrystalDecisions.CrystalReports.Engine

#End Region

<ComClass("F7506493-EA9F-4695-971B-F5020AF67A8D", "AB5E982D-7E44-4F1D-8C34-CE99B719FCF5", "6B36CAE9-1493-401A-BBA9-DC58FB302C83")>
Partial Public Class CSecurity

#Region "Events"

    ''' <summary>
    ''' The handler signature for this event is fixed by its delegate type, so every subscriber must
    ''' match that delegate exactly.
    ''' </summary>
    Public Event UpdateSystemsAuthorization As UpdateSystemsAuthorizationEventHandler

    Public Event AuthorizeSystem As AuthorizeSystemEventHandler

    ''' <summary>
    ''' Each variant has its own event and its own delegate type, so a handler can subscribe to only
    ''' the variants it needs rather than filtering one shared event.
    ''' </summary>
    Public Event AuthorizeAdvancedCycleTrader As AuthorizeAdvancedCycleTraderEventHandler
    Public Event AuthorizeARM2Stocks As AuthorizeARM2StocksEventHandler
    Public Event AuthorizeARM2Futures As AuthorizeARM2FuturesEventHandler
    Public Event AuthorizeARM2Funds As AuthorizeARM2FundsEventHandler
    Public Event AuthorizeARM3Stocks As AuthorizeARM3StocksEventHandler
    Public Event AuthorizeARM3Futures As AuthorizeARM3FuturesEventHandler
    Public Event AuthorizeARM3Funds As AuthorizeARM3FundsEventHandler

#End Region

#Region "Declarations"

    ''' <summary>
    ''' This field is Nothing, not an empty string, until it is assigned, so any code that reads it
    ''' before then must allow for Nothing.
    ''' </summary>
    Private msPath As String

    ''' <summary>
    ''' These two flags are separate from the mbAuthorized fields and, like them, read False until
    ''' set.
    ''' </summary>
    Private mbOTXpress As Boolean
    Private mbXPS As Boolean

    Private mbAuthorizedFutures As Boolean
    Private mbAuthorizedRT As Boolean
    Private mbAuthorizedPRO As Boolean


    ''' <summary>
    ''' Each mbAuthorized field is an independent flag, so setting one never changes another, even
    ''' where names share a stem, as ARM2 and ARM3 do.
    ''' </summary>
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
    Private mbAuthorizedMVX15 As Boolean
    Private mbAuthorizedXLS19 As Boolean
    Private mbAuthorizedVelroniaRSI As Boolean
    Private mbAuthorizedMarketVision As Boolean
    Private mbAuthorizedAllIndicators As Boolean

    ''' <summary>
    ''' These three fields differ only by suffix, and each is stored separately, so all three can be
    ''' True at once.
    ''' </summary>
    Private mbAuthorizedVT125EOD As Boolean
    Private mbAuthorizedVT125RT As Boolean
    Private mbAuthorizedVT125PRO As Boolean

    ''' <summary>
    ''' Declared with no bounds, this array is Nothing until it is sized by ReDim or by assigning an
    ''' array, so indexing it earlier throws a NullReferenceException.
    ''' </summary>
    Private mabSystemAuthorized() As Boolean

    ''' <summary>
    ''' This flag starts False like the others, so on its own it cannot tell whether the other flags
    ''' were never set or were set to False.
    ''' </summary>
    Private mbInitialized As Boolean

#End Region

End Class
