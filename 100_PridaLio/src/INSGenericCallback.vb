' Single-method callback; MyCallback receives only an integer ID.
Imports System.Runtime.InteropServices

<GuidAttribute("9E6E3B60-8C11-4BE9-8B6A-B7F65603639B")> _
Public Interface INSGenericCallback

#Region "Methods"
    Sub MyCallback(ByVal nID As Integer)
#End Region

End Interface
