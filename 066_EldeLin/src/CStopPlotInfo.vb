''' <summary>
''' Groups stop plot entries; each CStopPlotInfo holds one stop's jagged X/Y line arrays, styles and
''' point counts.
''' </summary>
Public Class CStopsPlotInfo
    Public Stops As New List(Of CStopPlotInfo)
End Class

Public Class CStopPlotInfo
    Public StopName As String
    Public StopLossType As Boolean
    Public X()() As Single
    Public Y()() As Single
    Public StyleIndex() As Int16
    Public NumPoints() As Integer
    Public NumLines As Integer
End Class
