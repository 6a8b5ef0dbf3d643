''' <summary>
''' Friend keeps this GUID visible only inside this assembly.
''' </summary>
Module modGUIDs

    ' GUID of Assembly 
    Friend Const ASSEMBLY_GUID As String = "0010D05D-A54D-420A-8812-4C44F24F59D1"

End Module
