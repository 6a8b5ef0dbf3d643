' Holds this assembly's GUID as a constant visible only within the project.
Option Explicit On

Friend Module modGUIDs

    Friend Const ASSEMBLY_GUID = "71F9C187-9F23-47D4-A6E9-40AA1698C43E"
 
End Module
