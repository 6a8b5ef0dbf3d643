''' <summary>
''' Declares paired Initialize and Terminate lifecycle calls for a store engine.
''' </summary>
Public Interface IStoreEngine

	Sub Initialize()
	Sub Terminate()

End Interface
