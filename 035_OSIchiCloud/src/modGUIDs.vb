'
'   Description:    Module storing component GUIDs.
'                   Interface GUIDs are stored with their respective classes.
'
'

Module modGUIDs
    ''' <summary>
    ''' Friend keeps this GUID visible only within this assembly.
    ''' </summary>
    Friend Const ASSEMBLY_GUID As String = "4FF91BA7-051D-4ED2-8F11-CEAFB5B0D17E"
End Module
