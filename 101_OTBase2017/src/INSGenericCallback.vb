Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
''' <summary>
''' Generic callback for overlywide types callback info.
''' </summary>
<Guid("E16CE99A-81D3-4335-A659-2053615581B8")> Public Interface INSGenericCallback
	''' <summary>
	'''   Member in called interface in which the object using this interface
	'''   will call back to inflict response.
	''' </summary>
	Sub MyCallback(ByVal nID As Integer)
End Interface
