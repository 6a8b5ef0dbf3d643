' Keeps the assembly GUID and the COM class and interface IDs, the last two matching the ComClass
' attribute on CVendorsUtils.
Option Strict Off
Option Explicit On

Module modGuids
    Friend Const ASSEMBLY_GUID As String = "A07FDBD7-99FE-40DA-B1D5-666BB032F016"
    Friend Const CVendorsUtilsClassID As String = "A53AFB7F-1FF8-404F-B171-9DA68EA526FA"
    Friend Const CVendorsUtilsInterfaceID As String = "9F61E785-253C-46A1-8727-E04B97676EDC"
End Module
