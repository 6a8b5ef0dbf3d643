''' <summary>
''' One column of a point-and-figure chart. anBox holds two box numbers indexed by enuDirection:
''' the lowest (down) and highest (up) box of the column.
''' </summary>
<System.Runtime.InteropServices.Guid(CPNFColumn_GUID)> _
Public Class CPNFColumn
    Public anBox() As Integer
    Public nDirection As enuDirection
    Public nFirstBoxIndex As Integer
    Public nLastBoxIndex As Integer
    Public nNumBoxes As Integer
    Public nPriceIndex As Integer
    Public nPriceIndexNextCol As Integer
End Class

''' <summary>
''' One box of a point-and-figure chart: its column, box number, price and the bars it spans.
''' </summary>
<System.Runtime.InteropServices.Guid(CPNFBox_GUID)> _
Public Class CPNFBox
    Public nPriceIndex As Integer
    Public nPriceIndexNextBox As Integer
    Public nColumn As Integer
    Public nBox As Integer
    Public nBoxColIndex As Integer
    Public nDirection As enuDirection
    Public fBoxPrice As Single
    Public bIsEmpty As Boolean
End Class
