' Voting strategies numbered 0 to 4 in declaration order, ClassicOT first as the zero value.
Option Explicit On

<System.Runtime.InteropServices.Guid("D8AEFED7-1B92-47AA-BE96-1B547DE219B5")> _
Public Enum enuVotingStrategy
    enuVotingStrategyClassicOT = 0
    enuVotingStrategySystemsOnly
    enuVotingStrategyARM2R2
    enuVotingStrategyARM2R3
    enuVotingStrategyARM2R4
End Enum
