''' <summary>
''' Friend constants are visible only inside this assembly; each GUID is written without braces.
''' </summary>
Module modGUIDs
    ' Unique for each Library and Version
    '
    Friend Const ASSEMBLY_GUID = "6FF3EA8F-242F-48FA-A116-49D6D46BBA84"
    ' Defines the ClassId of a class made visible to COM.
    Friend Const CSystemsLibClassId = "14FB3FAF-6C12-4DEF-B5E3-CE9DBECB03DF"

    'Defines the InterfaceId of the class's 'external' interface.
    Friend Const CSystemsLibInterfaceId = "68F956FC-AEB5-44C9-B647-F2B344453688"
End Module
