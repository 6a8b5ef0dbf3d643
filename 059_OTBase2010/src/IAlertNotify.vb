' Sink whose AlertFired receives a fired alert as an IAlert; Name identifies the sink.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("8456DCCF-8DC2-4D18-9700-FA332EAD7F94")> _
Public Interface IAlertNotify
    ReadOnly Property Name() As String

    Sub AlertFired(ByVal oAlert As OTBase2010.IAlert)
End Interface
