''' <summary>
''' Read-only COM contract giving a commodity's code, exchange and description as strings.
''' </summary>
<Runtime.InteropServices.Guid("C7E18D13-F42F-4F9C-A158-6390BCD97D1E")> _
Public Interface IOTCOTCommodityData
	ReadOnly Property Commodity() As String
	ReadOnly Property Exchange() As String ' New for TLB
	ReadOnly Property Description() As String
End Interface
