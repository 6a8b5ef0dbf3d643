' Declares, for COM interop under a fixed Guid, the contract of a manager that hands out
' trade-period objects for a symbol, country and exchange at a given periodicity and compression.
' It also holds exchange, country, currency, market-date and time-zone settings. Lookups take an
' ITradePeriodNotify callback object.
Option Strict Off
Option Explicit On

Imports EldeLin

<System.Runtime.InteropServices.Guid("A9310C7C-02BA-419F-91CC-25F134A4D15B")> _
Public Interface ITradePeriodMgr

   Function MaxTBOSize(ByVal nPeriodicity As enuPeriodicity, _
                       ByVal nCompression As Short) As Integer

   ''' <summary>
   ''' Default property, so oMgr(nPeriodicity, nCompression) reads DefaultTP without naming it.
   ''' </summary>
   Default ReadOnly Property DefaultTP(ByVal nPeriodicity As enuPeriodicity, _
         ByVal nCompression As Short) As INSTradePeriodPC


   Function GetReference(ByVal sSymbol As String, _
                         ByVal sCountry As String, _
                         ByVal sExchange As String, _
                         ByVal nPeriodicity As enuPeriodicity, _
                         ByVal nCompression As Short, _
                         ByVal nTimeZone As enuNSTimeZone, _
                         ByVal oNotify As ITradePeriodNotify) As INSTradePeriodPC

   ''' <summary>
   ''' Takes the GetReference arguments plus a base periodicity and compression, an offset with its
   ''' own periodicity, and a holiday flag.
   ''' </summary>
   Function GetReferenceEx(ByVal sSymbol As String, _
                           ByVal sCountry As String, _
                           ByVal sExchange As String, _
                           ByVal nPeriodicity As enuPeriodicity, _
                           ByVal nCompression As Short, _
                           ByVal nBasePeriodicity As enuPeriodicity, _
                           ByVal nBaseCompression As Short, _
                           ByVal nTimeZone As enuNSTimeZone, _
                           ByVal nOffset As Integer, _
                           ByVal nOffsetPeriodicity As enuPeriodicity, _
                           ByVal bIgnoreHolidays As Boolean, _
                           ByVal oNotify As ITradePeriodNotify) As INSTradePeriodPC

   Function MakeTradeDate(ByVal sCountry As String, _
                          ByVal sExchange As String, _
                          ByVal dDate As Date, _
                          ByVal nPeriodicity As enuPeriodicity, _
                          ByVal nCompression As Short) As Date

   Property DefaultCountry() As String

   Property DefaultExchange() As String

   Property SymbolsDBCountry() As String

   ReadOnly Property TimeZoneMgr() As INSTimeZoneMgr

   Sub DoExchangeSettings(ByVal bEditSymbolsDBCountry As Boolean)

   Sub DoHolidaySettings()

   ReadOnly Property ExchangesList() As INSCollection

   ReadOnly Property CountriesList() As INSCollection

   ReadOnly Property BASETBOOFFSET() As Integer

   ReadOnly Property CurrencySymbols() As INSCollection

   ReadOnly Property ExchageFile() As String

   ReadOnly Property ExchangesCountriesList() As IList(Of String)

   Property FixedMarketDate() As Boolean

   Property MarketDate() As Date

   ReadOnly Property SystemTimeZone() As enuNSTimeZone

   Property UseExchangeTimeZone() As Boolean

   Function GetExchangeCountry(ByVal sExchange As String) As String

End Interface
