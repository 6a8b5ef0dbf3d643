' Receiver identified by Name; NotifyBars gets symbol, country, exchange, periodicity and
' compression, but no symbol type.
Imports System.Runtime.InteropServices

<GuidAttribute("606F2399-FA93-493D-851F-AA7C1882ADFB")> _
Public Interface INSDataNotify

#Region "Properties"

    ReadOnly Property Name() As String

#End Region

#Region "Methods"
    Sub NotifyBars(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
#End Region

End Interface
