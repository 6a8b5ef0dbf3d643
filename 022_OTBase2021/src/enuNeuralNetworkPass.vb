' Declares COM-visible pass kinds numbered implicitly from enuAnalyze = 0 through enuReplaceInputs
' = 6, so reordering renumbers them.
Imports System.Runtime.InteropServices

<GuidAttribute("19FC0C59-755F-4BE9-B7DE-A79125EC125E")>
Public Enum enuNeuralNetworkPass
    enuAnalyze
    enuCollectDataInitialize
    enuCollectData
    enuCollectDataFinalize
    enuTrain
    enuTrainPerSymbol
    enuReplaceInputs
End Enum
