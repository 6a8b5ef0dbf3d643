' Declares the COM-visible enums for chart drawing: the drawing tool selected, how stored data is
' deleted, and how modifier keys, mouse buttons and cursor shapes are encoded. GuidAttribute pins
' each enum to a fixed GUID so COM clients see the same type identity.
Imports System.Runtime.InteropServices

<GuidAttribute("993DA30C-2A14-4C47-B27E-5BAE9E5B73F4")>
Public Enum enuDrawCommand
    ''' <summary>
    ''' With no explicit values, members count from 0 in declaration order (enuDrawPointer = 0
    ''' through enuDrawEightsAlert = 37), so inserting or reordering a member shifts every later
    ''' value.
    ''' </summary>
    enuDrawPointer
    enuDrawSupport
    enuDrawRay
    enuDrawLine
    enuDrawSegment
    enuDrawAlert
    enuDrawEights
    enuDrawFibonacciRetracement
    enuDrawRewardRisk
    enuDrawText
    enuDrawLongSignal
    enuDrawShortSignal
    enuDrawReinforcingLongSignal
    enuDrawReinforcingShortSignal
    enuDrawDelete
    enuDrawPriceMagnet
    enuDrawProp
    enuDrawPublish
    enuDrawFulcrum
    enuRegressionChannel
    enuPitchfork
    enuFibonacciArc
    enuGannFan
    enuTironeLevels
    enuDrawCycleLines
    enuDrawFibonacciExt
    enuDrawArc
    enuDrawEllipse
    enuDrawRectangle
    enuDrawParallelLines
    enuDrawVLine
    enuDrawArrow
    enuDrawTarget
    enuDrawInRange
    enuDrawOutRange
    enuDrawSineWave
    enuDrawSupResAlert
    enuDrawEightsAlert
End Enum

<GuidAttribute("86CC4460-3572-4AAF-9240-54B8B04EE763")>
Public Enum enuDeleteData
    enuDeleteNRecords
    enuDeletePastDate
    enuDeleteAll
End Enum

<GuidAttribute("2971F7EF-0DC1-4BB9-902F-714F2E66ECA5")>
Public Enum enuKeyMasks
    ''' <summary>
    ''' These are bit flags, so they combine with Or and are tested with And; Shift plus Ctrl is 1
    ''' Or 2 = 3.
    ''' </summary>
    enuShiftMask = 1
    enuCtrlMask = 2
    enuAltMask = 4
End Enum

<GuidAttribute("FC422922-B90C-4ECB-9E79-BC1F43E1F8F7")>
Public Enum enuMouseButtons
    enuLeftButton = 1
    enuRightButton = 2
    enuMiddleButton = 4
End Enum

<GuidAttribute("42288AB6-6E5B-475A-A627-A6FF2A58E64B")>
Public Enum enuMousePointers
    ''' <summary>
    ''' Every value is explicit, so the listing order does not matter, and 0 is enuDefault.
    ''' </summary>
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
