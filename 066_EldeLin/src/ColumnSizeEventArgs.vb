''' <summary>
''' Handler signature taking the raising object and its ColumnSizeEventArgs payload.
''' </summary>
Public Delegate Sub ColumnSizeEventHandler(ByVal sender As Object, ByVal e As ColumnSizeEventArgs)
