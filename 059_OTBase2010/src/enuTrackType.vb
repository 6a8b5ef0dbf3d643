' Kinds of track (vote, system or filter), numbered from zero.
Option Strict Off
Option Explicit On
<Runtime.InteropServices.Guid("16A25F2D-7CAC-45EE-8698-039485D3CB80")> _
Public Enum enuTrackType
	enuTrackTypeVote = 0
	enuTrackTypeSystem = 1
	enuTrackTypeFilter = 2
End Enum
