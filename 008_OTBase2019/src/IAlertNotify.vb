Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' Implementations receive AlertFired for each triggered alert and must also supply Name.
''' </summary>
<Guid("9BC856E9-5505-40C8-8035-D76563B048C3")> _
Public Interface IAlertNotify

    '
    '   Called when someone triggers a new alert
    Sub AlertFired(ByVal oAlert As IAlert)

    '
    '   Who am I?  We don't actually need a name but it's nice for tracking
    ReadOnly Property Name() As String

End Interface
