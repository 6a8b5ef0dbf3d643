' Declares a store engine lifecycle made of Initialize and Terminate.
#If COMPILED Then
Imports OTInterfaces2015
#End If


Public Interface IStoreEngine
	Sub Initialize()
	Sub Terminate()
End Interface
