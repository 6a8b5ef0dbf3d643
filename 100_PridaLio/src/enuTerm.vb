' Gives a term length. None is -1, below short at 0.
Imports System.Runtime.InteropServices

<Guid("182512A5-E136-402F-9B34-84250A2DC9C3")> Public Enum enuTerm
    enuTermNone = -1
    enuTermShort = 0
    enuTermMedium = 1
    enuTermLong = 2
End Enum
