' Declares a COM-visible listener contract. An implementer exposes a Name and is sent NotifyBars
' with a symbol, country, exchange, periodicity and compression. Unlike the analysis
' notifications, no symbol type is passed.
Imports System.Runtime.InteropServices

<Guid("DE04A6F0-1F33-4F84-9F62-F71AA2E4DB38")> _
Public Interface INSDataNotify

    ReadOnly Property Name() As String

    ' ---------------------------------------------------------
    '                   New Bars
    ' ---------------------------------------------------------
    Sub NotifyBars(ByVal sSymbol As String, _
                   ByVal sCountry As String, _
                   ByVal sExchange As String, _
                   ByVal nPeriodicity As enuPeriodicity, _
                   ByVal nCompression As Short)

End Interface
