''' <summary>
''' Friend keeps this constant visible only inside this assembly.
''' </summary>
Module modGUIDs
' Change this assembly GUID for each program you compile
Friend Const ASSEMBLY_GUID = "5887DC92-A06A-46D4-B257-7A1622A8BE60"

End Module
