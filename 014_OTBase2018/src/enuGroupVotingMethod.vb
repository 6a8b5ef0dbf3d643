''' <summary>
''' Ways a group's votes are combined, numbered from one; no member uses zero.
''' </summary>
<System.Runtime.InteropServices.GuidAttribute("D0FA23EE-6AE5-4C82-84FF-A3F33D0467BE")> _
Public Enum enuGroupVotingMethod

    enuMajority = 1
    enuAll = 2
    enuPercentage = 3
End Enum
