Module modGUIDs

    '   Make sure it's generated within Visual Studio.
    '
    '   We do not want to use <Assembly: Guid> the GUID changes every time the attribute
    '   is ever changed even if it is moved, and this makes this attribute useless for it's
    '   purpose

    Friend Const ASSEMBLY_GUID As String = "D320C57C-1C17-4140-99D7-C4A670C560D8"

End Module
