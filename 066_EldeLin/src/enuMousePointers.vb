' Mouse pointer shapes with explicit values 0 to 15, plus 99 for enuCustom.
Option Explicit On
Option Strict On
Imports System.Runtime.InteropServices

''' <summary>
''' Members are listed by name, not by value, so their order here has no effect on the numbers.
''' </summary>
<Guid("C8098848-5AFF-4D1C-8A42-EFB3656FAECD")> Public Enum enuMousePointers
   enuArrow = 1
   enuArrowHourGlass = 13
   enuArrowQuestion = 14
   enuCrossHair = 2
   enuCustom = 99
   enuDefault = 0
   enuHourGlass = 11
   enuIBeam = 3
   enuIconPointer = 4
   enuNoDrop = 12
   enuSizeAll = 15
   enuSizeNESW = 6
   enuSizeNS = 7
   enuSizeNWSE = 8
   enuSizePointer = 5
   enuSizeWE = 9
   enuUpArrow = 10
End Enum
