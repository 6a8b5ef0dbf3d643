' Neural network passes numbered 0 to 6 in member order, with enuAnalyze at 0.
Option Explicit On
Option Strict On

<System.Runtime.InteropServices.Guid("E7F2F8BD-7AA9-4E9E-9899-AC050E4CF79A")> Public Enum enuNeuralNetworkPass
  enuAnalyze
  enuCollectDataInitialize
  enuCollectData
  enuCollectDataFinalize
  enuTrain
  enuTrainPerSymbol
  enuReplaceInputs
End Enum
