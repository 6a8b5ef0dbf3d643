''' <summary>
''' Neural network passes 0 to 5; data collection is split into initialize, collect and finalize
''' values.
''' </summary>
<System.Runtime.InteropServices.Guid("5BB092EB-537F-4C47-8413-CD796AC10243")> _
Public Enum enuNeuralNetworkPass
    enuAnalyze = 0
    enuCollectDataInitialize = 1
    enuCollectData = 2
    enuCollectDataFinalize = 3
    enuTrain = 4
    enuTrainPerSymbol = 5
End Enum
