Imports System.Runtime.InteropServices

' This interface defines the methods that a calculations ActiveX must 
' implement so that OneTick can call in.
'
<GuidAttribute("D933DEF2-8A48-4293-AC24-EC28239E3C68")> _
Public Interface IFulcrumNotify

    ''' <summary>
    ''' This name identifies the listener, as Name does in INSAnalyzeNotify and INSDataNotify.
    ''' </summary>
    ReadOnly Property Name() As String

    ' Notification methods.
    Sub FulcrumFired(ByVal oFulcrum As IFulcrum)

End Interface
