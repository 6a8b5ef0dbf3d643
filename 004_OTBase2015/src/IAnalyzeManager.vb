' Disposable registry that adds and removes INSAnalyzeNotify sinks.
Imports System.Runtime.InteropServices

<Guid("34349095-AA63-47CE-85EA-DF17F6A629E1")> _
Public Interface IAnalyzeManager
	Inherits IDisposable
	Sub Notify(ByVal oNotify As INSAnalyzeNotify)
	Sub UnNotify(ByVal oNotify As INSAnalyzeNotify)
End Interface
