''' <summary>
''' Opens a database file given to Initialize, then offers Update, Terminate and read-only state
''' properties.
''' </summary>
<Runtime.InteropServices.Guid("48C1BD37-E8BC-47E9-A3C3-E4DCB9E633B0")> Public Interface IOTCot

  Function Initialize(ByVal sdbFileName As String) As Boolean
  Sub Update()
  Sub Terminate()
  ReadOnly Property Initialized() As Boolean
  ReadOnly Property DBFileName() As String
  ReadOnly Property CurrentDBStamp() As String

End Interface
