' Analysis runner; RunAnalysis can be forced or limited to the current list.
Imports System.Runtime.InteropServices

<Guid("8575A314-16B2-4F74-A40A-36EDD85FD8C5")> _
Public Interface IDSSManager

	Sub Initialize()
	Sub Terminate()


	Sub RunAnalysis(bCurrentFLListOnly As Boolean, bForce As Boolean)


End Interface
