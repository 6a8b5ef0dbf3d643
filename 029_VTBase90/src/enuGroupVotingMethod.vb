''' <summary>
''' Three voting rules, 1 to 3; zero is not a member.
''' </summary>
<System.Runtime.InteropServices.Guid("B4CFC315-4BDF-4152-BADD-2C678A787D5A")> _
Public Enum enuGroupVotingMethod
    enuMajority = 1
    enuAll = 2
    enuPercentage = 3
End Enum
