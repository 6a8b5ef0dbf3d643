' * Interface to API for COT Commodity Data

Option Strict On
<Runtime.InteropServices.Guid("C9EFB397-80BB-49AF-9FE9-B71C9BFC8BD3")> Public Interface IOTCOTCommodityData

  ''' <summary>
  ''' All three values are read-only; nothing in this interface can set them.
  ''' </summary>
  ReadOnly Property Commodity() As String
  ReadOnly Property Exchange() As String
  ReadOnly Property Description() As String

End Interface
