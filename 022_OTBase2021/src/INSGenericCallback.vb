Imports System.Runtime.InteropServices

'This is used to notify the UI when completing optimization
<GuidAttribute("776924AC-F36C-4873-A6ED-02B1B1EEFB65")> _
Public Interface INSGenericCallback
    ''' <summary>
    ''' Only an integer ID is passed, so the receiver must map it back to its own state.
    ''' </summary>
    Sub MyCallback(ByVal nID As Integer)
End Interface
