Imports System.Runtime.InteropServices

''' <summary>
''' The only member; callers get a concrete class rather than an interface type.
''' </summary>
<Guid("1199892B-B5AF-467B-86B1-142B3F0F124E")> _
Public Interface IVotingEngineLib
    ' When returning, the system has created the indicator to use it (must be deleted when finished).
    Function CreateIndicatorObjectByName(ByVal sIndicatorName As String) As CIndicatorBase

End Interface
