' Lists the voting strategies; values are implicit, so enuVotingStrategyClassicOT is 0 and
' enuVotingStrategyARM2R4 is 4.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' Represents the voting strategy
''' </summary>
<Guid("a95ff7c0-0e4f-42fe-be13-158afc5fea7d")> _
Public Enum enuVotingStrategy
    enuVotingStrategyClassicOT
    enuVotingStrategySystemsOnly
    enuVotingStrategyARM2R2
    enuVotingStrategyARM2R3
    enuVotingStrategyARM2R4
End Enum
