''' <summary>
''' Signature for handlers receiving column size changes through ColumnSizeEventArgs.
''' </summary>
Public Delegate Sub ColumnSizeEventHandler(ByVal sender As Object, ByVal e As ColumnSizeEventArgs)
