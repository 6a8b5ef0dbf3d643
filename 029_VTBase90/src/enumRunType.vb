Option Explicit On


''' <summary>
''' Two run kinds numbered from 1, so enuFullRun is 2 and zero matches no member.
''' </summary>
<System.Runtime.InteropServices.Guid("A064447C-4169-4784-A2E1-B5D797A14842")> _
Public Enum enumRunType
    enuPartialRun = 1
    enuFullRun
End Enum
