Imports System.Runtime.InteropServices

<Guid("2BC0BE32-5FA0-40F1-A08D-29B2C50164D8")> _
Public Enum enuVotingResultType
    ''' <summary>
    ''' No explicit values: Value is 0 and the default, Array is 4.
    ''' </summary>
    enuTypeValue
    enuTypeSpecialString

    'one value element array
    enuTypeGBDP
    enuTypeGSEE

    'array object
    enuTypeArray

    enuTypeDPSkelsLine
End Enum
