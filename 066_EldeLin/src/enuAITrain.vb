' Training mode: none, resume existing training, or full training. Zero means none.
Imports System.Runtime.InteropServices

<Guid("EEFD20A2-A0A3-4722-9F1D-27A7018808DC")> _
Public Enum enuAITrain As Integer
    enuAITrainNone = 0
    enuAITrainResumeTraining = 1
    enuAITrainFull = 2
End Enum
