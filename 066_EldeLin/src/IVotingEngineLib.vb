' Factory contract that builds indicator, plottable and system objects from names, short names, or
' a path plus ProgID. It also clones a CNSDPBase, with or without its actual data.
Imports System.Runtime.InteropServices

<Guid("DCB42F5B-55DA-4D8C-BE8F-300CC8385BBC")> _
Public Interface IVotingEngineLib
    Function CreateIndicatorObjectByName(ByVal sIndicatorName As String) As CIndicatorBase
    Function CreateIndicatorObjectByShortName(ByVal sIndicatorShortName As String) As CIndicatorBase
    Function CreateVBAPlottableObject(ByVal sPath As String, ByVal sProgID As String, ByVal bLoadUserSettings As Boolean) As CPlottableBase
    Function CreateSystemObjectByShortName(ByVal sSystemShortName As String) As CSystemBase
    Function CloneDP(ByVal oDP As CNSDPBase, ByVal bIncludeActualData As Boolean) As CNSDPBase
End Interface
