''' <summary>
''' Run kinds with explicit values 1 and 2; 0 names no member.
''' </summary>
<System.Runtime.InteropServices.Guid("4FED856F-287A-4395-9DA4-08FE85E653B0")> _
Public Enum enumRunType
    enuPartialRun = 1
    enuFullRun = 2
End Enum
