' Short-backed line flag enum, given a fixed GUID for COM interop.
Imports System.Runtime.InteropServices
<Guid("106D3966-5E45-400A-A2D7-2EDFF43C606F")> _
Public Enum enuLineFlags As Short
    B = 22  'continuation (-)
    BF = 38 'no start -)
End Enum
