' Names five voting strategies with fixed values 0 to 4.
Option Explicit On


<System.Runtime.InteropServices.Guid("2C9102FF-888C-43BA-9743-1A8082832265")> _
Public Enum enuVotingStrategy
    enuVotingStrategyClassicOT = 0
    enuVotingStrategySystemsOnly = 1
    enuVotingStrategyARM2R2 = 2
    enuVotingStrategyARM2R3 = 3
    enuVotingStrategyARM2R4 = 4
End Enum
