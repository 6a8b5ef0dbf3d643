''' <summary>
''' Declares a two-step lifecycle contract with an Initialize call and a Terminate call.
''' </summary>
Public Interface IStoreEngine
    Sub Initialize()
    Sub Terminate()
End Interface
