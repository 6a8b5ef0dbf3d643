Imports System.Runtime.InteropServices

''' <summary>
''' Shows the type of AI training in progress
''' </summary>
<Guid("ECF17BE1-5604-439F-B70A-28ADEA435AA8")> _
Public Enum enuAITrain
    ''' <summary>
    ''' No explicit values, so enuAITrainNone is 0 and the default.
    ''' </summary>
    enuAITrainNone
    enuAITrainResumeTraining
    enuAITrainFull
End Enum
