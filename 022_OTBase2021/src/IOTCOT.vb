' Declares read-only commodity details and a data object. The data object is initialized from a
' database file name, reports its state, file name and a stamp, and exposes Update and Terminate.
Imports System.Runtime.InteropServices
<Guid("CCFFE998-91A9-484C-A007-3322A7BDB4EA")> _
Public Interface IOTCOTCommodityData

    ReadOnly Property Commodity() As String
    ReadOnly Property Exchange() As String
    ReadOnly Property Description() As String

End Interface

<Guid("CF73335F-1498-46B7-8949-DEE1D4D62023")> _
Public Interface IOTCot

    Function Initialize(ByVal sdbFileName As String) As Boolean
    ReadOnly Property Initialized() As Boolean
    ReadOnly Property DBFileName() As String
    ReadOnly Property CurrentDBStamp() As String

    Sub Update()
    Sub Terminate()

End Interface
