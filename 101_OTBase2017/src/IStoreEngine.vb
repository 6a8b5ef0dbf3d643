''' <summary>
''' Declares only a lifecycle pair, Initialize and Terminate, with no parameters or results.
''' </summary>
Public Interface IStoreEngine
    Sub Initialize()
    Sub Terminate()
End Interface
