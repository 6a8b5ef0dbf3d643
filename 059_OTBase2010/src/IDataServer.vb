' Exposes a single read-write switch, UIDetectorFeatureEnabled.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("25BF5B42-C9A5-415D-8348-087B07D3C53C")> _
Public Interface IDataServer
    Property UIDetectorFeatureEnabled() As Boolean
End Interface
