''' <summary>
''' The voting engine's resource library: the icons, cursor and pictures its forms and controls
''' read as manifest resources of this assembly ("OSVotingEngineResource.Long.ico" ...). Callers
''' create a VotingEngineResource only to reach the assembly. The pictures are blank and the
''' drag cursor is a plain outline.
''' </summary>
Public Class VotingEngineResource

End Class
