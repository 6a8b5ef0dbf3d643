' Registers and unregisters INSAnalyzeNotify listeners through Notify and UnNotify, and is
' disposable through IDisposable.
Option Strict On
Option Explicit On

Imports System
Imports System.Runtime.InteropServices

<Guid("054D7B75-8C55-4CC1-B910-053D8D17B454")> Public Interface IAnalyzeManager

	Inherits IDisposable

    Sub Notify(ByVal oNotify As INSAnalyzeNotify)
    Sub UnNotify(ByVal oNotify As INSAnalyzeNotify)
End Interface
