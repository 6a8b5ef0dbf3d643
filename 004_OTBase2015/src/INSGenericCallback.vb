''' <summary>
''' Declares a callback with one method that receives an Integer identifier.
''' </summary>
<System.Runtime.InteropServices.Guid("0C4C76A9-6329-4026-AB73-B6B40B1A174E")> _
Public Interface INSGenericCallback
    Sub MyCallback(ByVal nID As Integer)
End Interface
