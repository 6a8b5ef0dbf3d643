''' <summary>
''' Declares one method, taking a profile path and a force-reload flag.
''' </summary>
<Guid("8C065247-ECE1-44D8-BD3A-F5C524FDADCD")> _
Public Interface IWorldManager
    Sub SetCurrentWorld(ByVal sProfilePath As String, ByVal bForceReload As Boolean)
End Interface
