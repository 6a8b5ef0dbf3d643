' Voting strategy choice; with no explicit values, members run from 0 to 4.
Option Strict Off
Option Explicit On
<Runtime.InteropServices.Guid("762D5E90-B6DB-486E-AF6B-26FD28467E83")> _
Public Enum enuVotingStrategy
	enuVotingStrategyClassicOT
	enuVotingStrategySystemsOnly
	enuVotingStrategyARM2R2
	enuVotingStrategyARM2R3
	enuVotingStrategyARM2R4
End Enum
