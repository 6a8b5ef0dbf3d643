' Defines the callback contract for account events: each Sub receives the IAccount concerned, and
' the read-only Name identifies the listener. IBrokerClient.AdviseAccountEvents accepts this
' interface.
Option Strict On
Imports System.Runtime.InteropServices
<Guid("4FC1A28E-AF10-42E2-9681-CA7888E73A98")> _
Public Interface IAccountEventsNotify

#Region " Properties and Methods "
#Region " Methods "
    Sub AccountAdded(ByVal oAccount As IAccount)
    Sub AccountRemoved(ByVal oAccount As IAccount)
    Sub AccountUpdated(ByVal oAccount As IAccount)
    Sub AccountChanged(ByVal oAccount As IAccount)
    Sub AccountDefaultChanged(ByVal oAccount As IAccount)
    Sub EquityCurveUpdated(ByVal oAccount As IAccount)
#End Region

#Region " Properties "
    ReadOnly Property Name() As String
#End Region
#End Region
End Interface
