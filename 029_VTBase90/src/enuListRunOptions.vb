''' <summary>
''' Run on the current list (1) or on every list in the profile (2).
''' </summary>
<System.Runtime.InteropServices.Guid("A4D0EC70-548B-4531-B2B6-B9D335151C92")> _
Public Enum enuListRunOptions
    enuCurrentList = 1
    enuAllListsInProfile = 2
End Enum
