' Declares a COM callback contract through which a named, prioritized listener hears of script
' deletions, batched script changes closed by a final call, and delegate updates.
Option Strict On

Imports System.Runtime.InteropServices

<GuidAttribute("EA469C38-3749-40AB-8CFE-3419C1221195")> _
Public Interface IOTVBAScriptNotify

    ReadOnly Property VBAScriptNotifyName() As String
    Property VBAScriptNotifyUniqueID() As Integer
    ReadOnly Property VBAScriptNotifyPriority() As enumNotifyPriority

    Sub VBAScriptDeleted(ByVal nType As enumVBAScriptType, ByVal sProgID As String)
    ''' <summary>
    ''' The two ByRef arrays carry script types and ProgIDs side by side.
    ''' </summary>
    Sub VBAScriptChanged(ByRef anType() As enumVBAScriptType, ByRef asProgID() As String)
    Sub VBAScriptChangedFinalCall()
    Sub DelegatesUpdated(ByVal nType As enuVBACompileProject)

End Interface
