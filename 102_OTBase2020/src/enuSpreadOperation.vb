' Lists arithmetic ways of combining two values.
Option Strict Off
Option Explicit On

Public Enum enuSpreadOperation
    ''' <summary>
    ''' Zero, so an unset value of this enum means no operation.
    ''' </summary>
    None = 0
    Addition
    SubtractionAB
    SubtractionBA
    Multiplication
    DivisionAB
    DivisionBA
End Enum
