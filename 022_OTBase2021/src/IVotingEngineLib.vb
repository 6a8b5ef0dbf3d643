' Declares a COM-visible factory that creates indicator and system objects by name or short name,
' and VBA plottable objects by path and program ID. It also clones a data provider.
Imports System.Runtime.InteropServices

<Guid("B435E9B4-CC95-4818-9081-5BCC212DBA8A")>
Public Interface IVotingEngineLib
	Function CreateIndicatorObjectByName(ByVal sIndicatorName As String) As CIndicatorBase
	Function CreateIndicatorObjectByShortName(ByVal sIndicatorShortName As String) As CIndicatorBase
       Function CreateVBAPlottableObject(ByVal sPath As String, ByVal sProgID As String, ByVal bLoadUserSettings As Boolean) As CPlottableBase
       Function CreateSystemObjectByShortName(ByVal sSystemShortName As String) As CSystemBase
       Function CloneDP(ByVal oDP As CNSDPBase, ByVal bIncludeActualData As Boolean) As CNSDPBase
   End Interface
