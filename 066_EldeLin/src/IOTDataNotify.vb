Option Strict Off
Option Explicit On
<Runtime.InteropServices.Guid("52ABD287-1450-4923-894C-0213BFA7DC12")> _
   Public Interface IOTDataNotify

       ' Was tick informs data object; follows his logic of retrieving or updating.
       Sub NotifyTick(ByVal oRTData As IOTRTData, ByVal bTrade As Boolean, ByVal bLastTick As Boolean)

       ' Add bars
       Sub NotifyBars(ByVal oRTData As IOTRTData, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nNumBars As Integer)

       ' Other notify events
       Sub NotifyChange(ByVal oRTData As IOTRTData, ByVal nMessage As enuDataChangedType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

       ''' <summary>
       ''' Read-only, so the notified object describes itself; nothing here sets them.
       ''' </summary>
       ReadOnly Property Name() As String
       ReadOnly Property IsChart() As Boolean
   End Interface
