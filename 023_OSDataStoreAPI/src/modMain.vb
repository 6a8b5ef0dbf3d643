''' <summary>
''' Defines project naming constants, a strong-name key file path and the engine process's
''' executable name.
''' </summary>
Module modMain
Public Const PROJECT_NAME = "DataStoreAPI"
Public Const PROJECT_NAME_SHORT = "DataStoreAPI"
Public Const PROJECT_NAMESPACE = "OSDataStoreAPI"
Public Const PROJECT_ASSEMBLY_KEY = "Z:\VB60\Dlls\DataStoreAPI.snk"
Public Const ENGINE_PROCESS_NAME = "OTDataStoreEngine2010.EXE"

End Module
