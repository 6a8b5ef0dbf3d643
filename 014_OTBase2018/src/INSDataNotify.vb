' Named listener for bar notices by symbol, country, exchange and timeframe, with no symbol type.
Imports System.Runtime.InteropServices

<Guid("A61F5B60-17E6-4763-9F26-83F5B5449F4F")> _
Public Interface INSDataNotify

    ReadOnly Property Name() As String
    Sub NotifyBars(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

End Interface
