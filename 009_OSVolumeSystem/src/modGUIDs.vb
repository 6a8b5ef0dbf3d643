''' <summary>
''' Holds the assembly's GUID string as a Friend constant within this project.
''' </summary>
Module modGUIDs


#Region "Public Constants"

    Friend Const ASSEMBLY_GUID As String = "49528A7F-4AC7-4E95-A0B0-D3FDA8D01E2F"

#End Region

End Module
