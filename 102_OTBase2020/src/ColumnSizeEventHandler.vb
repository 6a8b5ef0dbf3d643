''' <summary>
''' Handler signature for column-size events: the sending object plus a ColumnSizeEventArgs.
''' </summary>
Public Delegate Sub ColumnSizeEventHandler(ByVal sender As Object, ByVal e As ColumnSizeEventArgs)
