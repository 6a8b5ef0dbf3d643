' Sets a GUID-tagged factory contract that builds a CIndicatorBase object from an indicator name.
#Region " Imports"

Imports System.Runtime.InteropServices

#End Region

<Guid("858446DB-CF9A-4610-9EC8-2843DF798D00")> _
Public Interface IVotingEngineLib

#Region " Methods"

    Function CreateIndicatorObjectByName(ByVal sIndicatorName As String) As CIndicatorBase

#End Region

End Interface
