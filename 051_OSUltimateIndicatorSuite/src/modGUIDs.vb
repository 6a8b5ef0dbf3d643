''' <summary>
''' Keeps the assembly GUID as a constant visible only within this assembly.
''' </summary>
Module modGUIDs
  Friend Const ASSEMBLY_GUID As String = "DD9408D3-3494-4D6E-9E5C-60E6B3E29C81"

End Module
