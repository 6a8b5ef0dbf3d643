Option Strict Off
Option Explicit On


Imports System.Runtime.InteropServices

'------------------------------------------------------------------------
<Guid("B51B70DD-CB54-438B-9B08-7318779DD7BE")> Public Interface IAlertNotify

    '------------------------------------------------------------------------
    '   Member properties
    ReadOnly Property Name() As String

    '------------------------------------------------------------------------
    '   Member functions
    Sub AlertFired(ByVal oAlert As IAlert)

End Interface
