''' <summary>
''' Callback sink handed a fired IAlert through AlertFired; Name identifies the sink.
''' </summary>
<System.Runtime.InteropServices.Guid("C64773B3-A022-469C-93F3-2625090B6C91")> _
Public Interface IAlertNotify

    ReadOnly Property Name() As String

#Region " Methods "

    Sub AlertFired(ByVal oAlert As IAlert)

#End Region 'Methods

End Interface
