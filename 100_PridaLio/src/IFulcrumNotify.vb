' Receiver with a Name; FulcrumFired is handed the fulcrum object the notification concerns.
Imports System.Runtime.InteropServices

<GuidAttribute("42F22FB0-477F-40C0-9A05-133C7DCE8D8E")> _
Public Interface IFulcrumNotify

#Region "Properties"
    ReadOnly Property Name() As String
#End Region

#Region "Methods"
    Sub FulcrumFired(ByVal oFulcrum As IFulcrum)
#End Region

End Interface
