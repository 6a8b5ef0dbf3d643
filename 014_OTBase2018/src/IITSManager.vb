' Lifecycle contract: Initialize, Load with an optional force, Compile, and Terminate. Settings
' and method views take an entitlement flag.
Imports System.Runtime.InteropServices

<Guid("F2AB447B-A709-4097-A7FA-090AA4B7F874")> _
Public Interface IITSManager

    Sub Initialize()
    Sub Terminate()
    Sub Load(ByVal bForce As Boolean)
    Function Compile() As Boolean
    Function EditSettings(ByVal bITSEntitled As Boolean) As Boolean
    Function ViewMethods(ByVal bITSEntitled As Boolean) As Boolean
    Sub ProfileOpened()
    Function IsDefaultMethodOptimized() As Boolean
    Function DefaultMethodHasRanking() As Boolean
    Function RunMethodOnRightEdge(ByVal oLanbeTro As IOTLanbeTro) As Boolean

End Interface
