' Bit flags of conditions a process needs; ALL is 15, the first four flags 1+2+4+8, and excludes
' every flag from 16 up.
Imports System.Runtime.InteropServices

<Guid("187FA440-C7B2-4B79-A334-59DF97DE6172")> Public Enum enuProcessRequire
  None = 0
  NotInDataEvent = 1
  NotInAnalysisEvent = 2
  SameProfile = 4
  SameMode = 8
  ALL = 15
  AllowDuringExiting = 16
  AllowOnlyOnce = 32
  EmptyCallstack = 64
  NoUserInteraction = 128
  AlwaysRunThroughTheQueue = 256
End Enum
