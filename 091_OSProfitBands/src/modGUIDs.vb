' Holds the fixed GUID string that identifies this assembly.
Option Strict On
Option Explicit On

Imports System

Module modGUIDs
	Friend Const ASSEMBLY_GUID As String = "896346FB-01F8-44D0-8835-8141161950FD"
End Module
