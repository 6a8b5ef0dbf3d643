' Mouse buttons and modifier keys as single bits, combined with Or; Shift plus Ctrl is 3.
Option Explicit On
Option Strict On
Imports System.Runtime.InteropServices

<Guid("589BEE5E-4E2B-4B7D-B2A7-B198D19B79D0")> Public Enum enuMouseButtons
  enuLeftButton = 1
  enuRightButton = 2
  enuMiddleButton = 4
End Enum

<Guid("5265B027-BF2A-4F26-82A8-F871A316C680")> Public Enum enuKeyMasks
  enuShiftMask = 1
  enuCtrlMask = 2
  enuAltMask = 4
End Enum
