''' <summary>
''' Holds the GUID string constant used to identify the assembly.
''' </summary>
Friend Module modGUIDs
#Region "Assembly GUIDs"

    Friend Const ASSEMBLY_GUID As String = "91270191-EAD8-42D6-A37B-E6B192CDE950"

#End Region
End Module
