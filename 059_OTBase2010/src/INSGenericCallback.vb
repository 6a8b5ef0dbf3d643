' Single-method callback that hands an Integer identifier to the implementer.
Imports System.Runtime.InteropServices

<Guid("562C9057-7516-4625-A275-8E50AFFE5D32")> _
Public Interface INSGenericCallback
    Sub MyCallback(ByVal nID As Integer)
End Interface
