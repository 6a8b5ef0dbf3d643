' Minimal callback that receives only an Integer ID.
Imports System.Runtime.InteropServices

<Guid("C5F91312-E63C-472A-BBF6-7A729C987533")> _
Public Interface INSGenericCallback

    Sub MyCallback(ByVal nID As Integer)

End Interface
