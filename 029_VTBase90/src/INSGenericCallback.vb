' Defines a single callback that receives an Integer identifier.
Option Strict Off
Option Explicit On 

Imports System.Runtime.InteropServices

<Guid("B60A4762-6A7F-4636-B48F-8BF7E27698C8")> _
Public Interface INSGenericCallback
	Sub MyCallback(ByVal nID As Integer)
End Interface
