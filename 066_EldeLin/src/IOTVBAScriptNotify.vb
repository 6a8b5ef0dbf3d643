' Declares a receiver for script events: a name, an assignable unique ID and a priority, plus
' calls for a deleted script, a batch of changed scripts, a final change call and updated
' delegates.
Imports System.Runtime.InteropServices
<Guid("67E10BBB-C587-4646-B0E9-31C064231CBD")> _
Public Interface IOTVBAScriptNotify
    ReadOnly Property VBAScriptNotifyName() As String
    Property VBAScriptNotifyUniqueID() As Integer
    ReadOnly Property VBAScriptNotifyPriority() As enumNotifyPriority
    Sub VBAScriptDeleted(ByVal nType As enumVBAScriptType, ByVal sProgID As String)
    Sub VBAScriptChanged(ByRef anType() As enumVBAScriptType, ByRef asProgID() As String)
    Sub VBAScriptChangedFinalCall()
    Sub DelegatesUpdated(ByVal nType As enuVBACompileProject)
End Interface
