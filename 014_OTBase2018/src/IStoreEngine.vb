' Declares a two-step lifecycle with no arguments: Initialize, then Terminate.
Option Explicit On

Public Interface IStoreEngine

#Region "Methods"

    Sub Initialize()
    Sub Terminate()

#End Region

End Interface
