' Declares one GUID string constant for this assembly, visible only inside the project.
Option Strict On
Option Explicit On
Module modGUIDs

  Friend Const ASSEMBLY_GUID As String = "8955FD43-F765-470F-B863-1A8BA801C3B1"

End Module
