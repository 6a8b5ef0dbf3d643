' Factory contract that creates indicator, system and plottable objects from names or from a path
' and program ID, and copies CNSDPBase objects.
Option Strict Off
Option Explicit On


Imports System.Runtime.InteropServices


<Guid("461577DA-EF8E-43D6-B827-8F414AA587F1")> _
Public Interface IVotingEngineLib
  Function CreateIndicatorObjectByName(ByVal sIndicatorName As String) As CIndicatorBase
  Function CreateIndicatorObjectByShortName(ByVal sIndicatorShortName As String) As CIndicatorBase
  ''' <summary>
  ''' bLoadUserSettings lets the caller choose whether stored user settings are loaded into the new
  ''' plottable.
  ''' </summary>
  Function CreateVBAPlottableObject(ByVal sPath As String, ByVal sProgID As String, _
                                    ByVal bLoadUserSettings As Boolean) As CPlottableBase
  Function CreateSystemObjectByShortName(ByVal sSystemShortName As String) As CSystemBase
  ''' <summary>
  ''' bIncludeActualData chooses whether the copy carries the actual data as well.
  ''' </summary>
  Function CloneDP(ByVal oDP As CNSDPBase, ByVal bIncludeActualData As Boolean) As CNSDPBase
End Interface
