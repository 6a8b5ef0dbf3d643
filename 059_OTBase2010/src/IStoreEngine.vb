''' <summary>
''' Declares only a parameterless Initialize and Terminate pair.
''' </summary>
Public Interface IStoreEngine

    Sub Initialize()
    Sub Terminate()

End Interface
