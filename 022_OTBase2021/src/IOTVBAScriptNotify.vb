''' <summary>
''' Callback contract for script events: an implementer exposes a name, a settable ID and a
''' priority, and receives deletions, changes as parallel ByRef arrays, a final-call signal and
''' delegate updates.
''' </summary>
<System.Runtime.InteropServices.Guid("CF3FFEBF-46F4-4A64-B51F-3B71DB1FADE6")> _
Public Interface IOTVBAScriptNotify
    ReadOnly Property VBAScriptNotifyName() As String
    Property VBAScriptNotifyUniqueID() As Integer
    ReadOnly Property VBAScriptNotifyPriority() As enumNotifyPriority
    Sub VBAScriptDeleted(ByVal nType As enumVBAScriptType, ByVal sProgID As String)
    Sub VBAScriptChanged(ByRef anType() As enumVBAScriptType, ByRef asProgID() As String)
    Sub VBAScriptChangedFinalCall()
    Sub DelegatesUpdated(ByVal nType As enuVBACompileProject)
End Interface
