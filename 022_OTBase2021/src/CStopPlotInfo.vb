''' <summary>
''' Public fields and an empty constructor; callers must allocate every array.
''' </summary>
Public Class CStopPlotInfo
    Public StopName As String
    Public StopLossType As Boolean   'TRUE For stop loss FALSE for target

    Public X()() As Single
    Public Y()() As Single
    Public StyleIndex() As Int16
    Public NumPoints() As Int32
    Public NumLines As Int32

    Sub New()
    End Sub

End Class
