''' <summary>
''' Declares a lifecycle contract of Initialize and Terminate calls.
''' </summary>
Public Interface IStoreEngine

    Sub Initialize()
    Sub Terminate()

End Interface
