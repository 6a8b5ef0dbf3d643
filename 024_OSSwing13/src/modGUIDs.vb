' Holds the assembly's fixed identifier as a string constant.
Option Explicit On
Option Strict On

Friend Module modGUIDs
  Friend Const ASSEMBLY_GUID As String = "410A3461-731B-439D-A3FD-ED8AC06C58D7"
End Module
