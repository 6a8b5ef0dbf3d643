Imports System.Runtime.InteropServices

''' <summary>
''' Voting strategies without explicit values, numbered 0 to 4 in order.
''' </summary>
<Guid("FDAF1CDC-DA28-47D8-8169-7B3F85E98659")> Public Enum enuVotingStrategy
    ''' <summary>
    ''' Being 0, ClassicOT is the value of any unset field.
    ''' </summary>
    enuVotingStrategyClassicOT
    enuVotingStrategySystemsOnly
    enuVotingStrategyARM2R2
    enuVotingStrategyARM2R3
    enuVotingStrategyARM2R4
End Enum
