' Receives script change events: a single deletion given by type and ProgID, a batch change passed
' as two ByRef arrays, and a separate final call. The notifier can read the name and priority and
' can set the unique id.
Imports System.Runtime.InteropServices

<Guid("A011AF68-4ADD-4296-A8D3-F246CC5DAF69")> _
Public Interface IOTVBAScriptNotify
  ReadOnly Property VBAScriptNotifyName() As String
  Property VBAScriptNotifyUniqueID() As Integer
  ReadOnly Property VBAScriptNotifyPriority() As enumNotifyPriority

  Sub VBAScriptDeleted(ByVal nType As enumVBAScriptType, ByVal sProgId As String)
  Sub VBAScriptChanged(ByRef anType() As enumVBAScriptType, ByRef asProgID() As String)
  Sub VBAScriptChangedFinalCall()

  Sub DelegatesUpdated(ByVal nType As enuVBACompileProject)

End Interface
