' IOTCOTCommodityData exposes read-only descriptive fields. IOTCot has a lifecycle of Initialize
' with a database file name, then Update and Terminate, and Initialized reports the state.
Imports System.Runtime.InteropServices

<Guid("5018E370-5337-481B-9444-077521D8CF08")> Public Interface IOTCOTCommodityData

    ReadOnly Property Commodity() As String
    ReadOnly Property Exchange() As String
    ReadOnly Property Description() As String
End Interface
<Guid("64925D77-6B3D-40CF-8081-8D5895F15A6B")> Public Interface IOTCot

    Function Initialize(ByVal sdbFileName As String) As Boolean
    Sub Update()
    Sub Terminate()

    ReadOnly Property Initialized() As Boolean
    ReadOnly Property DBFileName() As String
    ReadOnly Property CurrentDBStamp() As String

End Interface
