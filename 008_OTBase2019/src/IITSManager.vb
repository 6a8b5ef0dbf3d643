' Pairs Initialize with Terminate around loading (optionally forced), compiling, and the settings
' and method views, which take an entitlement flag. RunMethodOnRightEdge works on an IOTLanbeTro.
Option Strict On
Imports System.Runtime.InteropServices

<Guid("84B4C576-236C-4673-8A2E-D85A9D259683")> _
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
