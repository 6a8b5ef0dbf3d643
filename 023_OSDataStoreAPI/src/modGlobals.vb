''' <summary>
''' Holds one project-wide CDataStoreAPI reference, which stays Nothing until code assigns it.
''' </summary>
Public Module modGlobals
  Public goDataStore As CDataStoreAPI
End Module
