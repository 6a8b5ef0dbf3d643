' Contract a library implements: Init receives the main object, then CreateMainForm builds and
' returns its main form UI.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("E0D39D01-8BC3-478D-8EDF-841EF42E4793")> Public Interface IVTEXE
    Sub Init(ByVal oConverted As IVTMDIMain)

    Function CreateMainForm() As IVTMDIMainUI
End Interface
