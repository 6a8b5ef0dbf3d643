' A bare lifecycle contract with only an Initialize and a Terminate method.
Option Strict On
Option Explicit On

Public Interface IStoreEngine

    Sub Initialize()
    Sub Terminate()

End Interface
