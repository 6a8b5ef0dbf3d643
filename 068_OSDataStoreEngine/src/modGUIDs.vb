' Holds the fixed GUID strings under which the assembly and the engine class are exposed to COM.
Option Explicit On
Option Strict On

Module modGUIDs

    '--------------------------------------------------------------
    ' COM API GUIDs
    '--------------------------------------------------------------

    Friend Const ASSEMBLY_GUID As String = "CB8C77A9-B965-4DB5-B0FB-035B1F6AFB82"

    Friend Const CDATAENGINE_GUID As String = "9D2DE779-FDB6-408A-B1B2-1F745492DD6B"

End Module
