' Registers and unregisters INSAnalyzeNotify sinks through Notify and UnNotify, and is released
' with Dispose.
Option Strict Off
Option Explicit On 

Imports System

<System.Runtime.InteropServices.Guid("8B64A181-6F99-41C6-800D-774BE16F3416")> _
Public Interface IAnalyzeManager

    Inherits IDisposable

#Region " Methods "

    Sub Notify(ByVal oNotify As INSAnalyzeNotify)

    Sub UnNotify(ByVal oNotify As INSAnalyzeNotify)

#End Region 'Methods

End Interface
