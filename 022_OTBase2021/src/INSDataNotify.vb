' This interface defines the methods that a notification ActiveX must 
' implement so that OneTick can call in.
'
<System.Runtime.InteropServices.GuidAttribute("B38BC3C6-E7E6-4C74-B744-477B4922206B")> _
Public Interface INSDataNotify

    ' Method used to Identify the Notification object.
    '
    ReadOnly Property Name() As String

    ' Method to:
    '   a) Rebuild bar data or
    '   b) Add a bar to It's DPs
    '   c) or NotifyTickData to repeatedly update the latest bars
    '   
    Sub NotifyBars(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)


End Interface
