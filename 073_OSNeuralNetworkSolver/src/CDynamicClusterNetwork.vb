''' <summary>
''' One window of a dynamic (retrained) or clustered NN Score block: the long and short networks
''' trained on the samples collected from StartDataCollection up to EndDataCollection, used for
''' the bars up to EndAnalysis, for one symbol and individual. 098 CBlockScoring keeps them in
''' order of date and frmNNRun trains them.
''' </summary>
Public Class CDynamicClusterNetwork

    Public Property LongNeuralNetwork As CNeuralNetwork
    Public Property ShortNeuralNetwork As CNeuralNetwork
    Public Property StartDataCollection As Date
    Public Property EndDataCollection As Date
    Public Property EndAnalysis As Date
    Public Property TrainedLong As Boolean
    Public Property TrainedShort As Boolean
    Public Property Symbol As String
    Public Property Individual As Integer

End Class
