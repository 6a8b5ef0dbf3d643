''' <summary>
''' Holds the assembly's fixed GUID string as a Friend constant, visible only within this assembly.
''' </summary>
Friend Module modGUIDs

#Region "Constants"

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' GUID for the assembly
    ''' </summary>
    ''' -----------------------------------------------------------------------------

    Friend Const ASSEMBLY_GUID As String = "A2B9F4B9-692E-487A-8DE4-901A45ECF17F"

#End Region

End Module
