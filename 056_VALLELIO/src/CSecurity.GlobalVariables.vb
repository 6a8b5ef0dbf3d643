Option Strict Off
Option Explicit On

Imports System.Math
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports System.Security.Cryptography
Imports Microsoft.Win32

Partial Public Class CSecurity

#Region "Global Variables"


#End Region

End Class
