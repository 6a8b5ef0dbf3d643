' Lists three training choices, numbered 0 to 2: none, resume training, or full.
#Region " Imports"

Imports System.Runtime.InteropServices

#End Region

<Guid("25AB6703-0EA8-43E0-A542-07EBB83F113B")> _
Public Enum enuAITrain
    enuAITrainNone
    enuAITrainResumeTraining
    enuAITrainFull
End Enum
