Option Strict On
Option Explicit On 

Imports System
Imports System.Runtime.InteropServices
''' <summary>
''' Secret interface between OTBase and FulcrumEditor2
''' </summary>
<Guid("BF96C5C3-3F2F-496A-89F3-BAF98AB354F1")> Public Interface IFulcrumNotify

    ReadOnly Property Name() As String
    ''' <summary>
    ''' The listener receives the whole IFulcrum, so it can read State and the levels directly.
    ''' </summary>
    Sub FulcrumFired(ByVal oFulcrum As SyveVan.IFulcrum)

End Interface
