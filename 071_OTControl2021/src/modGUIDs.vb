''' <summary>
''' Holds the GUID strings for the assembly and the COM-visible controls; the ComClass attribute on
''' CCTRLWalkForward takes its class and interface IDs from here.
''' </summary>
Module modGUIDs
    Friend Const ASSEMBLY_GUID As String = "BE199E7C-797E-40C1-A795-3820D096851B"

    Friend Const CCTRLLanbeTroClassID As String = "749ABCDE-423A-46AA-BC00-AB7DB964C66B"
    Friend Const CCTRLLanbeTroInterfaceID As String = "749ABCDE-423A-46AA-BC00-AB7DB964C66B"

    Friend Const CCTRLWalkForwardClassID As String = "A48801E8-C9F0-4FF5-966F-CE098398F41B"
    Friend Const CCTRLWalkForwardInterfaceID As String = "AFD0EB55-BBA3-4EDB-B69A-976BD6D723F3"
End Module
