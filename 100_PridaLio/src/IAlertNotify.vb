''' <summary>
''' Callback through which a named listener is handed each fired IAlert.
''' </summary>
<Runtime.InteropServices.Guid("32BEEE28-8403-4858-8F5D-00BB34DA482E")>
Public Interface IAlertNotify

  ReadOnly Property Name As String    'Get own name 
  Sub AlertFired(ByVal oAlert As IAlert)

End Interface
