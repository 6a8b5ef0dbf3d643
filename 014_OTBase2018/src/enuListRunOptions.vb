''' <summary>
''' How far a list run reaches: the current list only, or every list in the profile.
''' </summary>
<System.Runtime.InteropServices.GuidAttribute("6E09B3F0-D982-4A15-82D5-982E858D5F8F")> _
Public Enum enuListRunOptions
    enuCurrentList = 1
    enuAllListsInProfile = 2
End Enum
