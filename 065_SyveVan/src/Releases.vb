' Partial module holding an enum of assembly version options, where Default is 0 and Minor is 1.
Partial Public Module Releases

  Public Enum enuAssemblyVersionOptions As Integer
    [Default]
    Minor
  End Enum
End Module
