' Single-method callback: whoever holds the object signals it with an Integer ID, and the receiver
' decides what that ID means.
Imports System.Runtime.InteropServices
''--------------------------------------------------------------------------------------------------
'' GENERIC CALLBACK
''--------------------------------------------------------------------------------------------------
<Guid("C1A8F54F-442F-4004-985B-0C3EC1A3DD80")> _
Public Interface INSGenericCallback

#Region "Properties & Methods"

	Sub MyCallback(ByVal nID As Integer)

#End Region

End Interface
