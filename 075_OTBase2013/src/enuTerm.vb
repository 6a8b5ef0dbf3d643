' Terms where None is -1, leaving Short, Medium and Long at 0, 1, 2.
Option Explicit On

<System.Runtime.InteropServices.Guid("EB67496C-2A58-41BC-8F19-385E8EDB74B4")> _
Public Enum enuTerm
    enuTermNone = -1
    enuTermShort = 0
    enuTermMedium
    enuTermLong
End Enum
