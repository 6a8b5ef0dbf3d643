' Declares an empty class carrying a fixed COM interop Guid attribute.
Imports System.Windows.Forms
<Global.System.Runtime.InteropServices.Guid("64D974BA-DFD4-4E7A-8CF8-B932161E44ED")> _
Public Class ctlThreadSynch
End Class
