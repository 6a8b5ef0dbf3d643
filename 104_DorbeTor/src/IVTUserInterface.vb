' Declares the display settings the user-interface object keeps: loading and saving preferences,
' building the transform UI, rendering, and many colour, opacity, layout and visibility
' properties. Colours are exchanged as Integers, except the plane colour, which is passed as
' separate byte channels.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("3207EB26-9CB9-4AFF-9AE8-B321E2564518")> Public Interface IVTUserInterface

    Sub LoadUserPreferences()
    Sub SaveUserPreferences()

    ''' <summary>
    ''' bCreateControls lets a caller set up the transform UI with or without creating the controls.
    ''' </summary>
    Sub InitializeTransformUI(ByVal bCreateControls As Boolean)
    ''' <summary>
    ''' Render reports its outcome as an Integer.
    ''' </summary>
    Function Render() As Integer

    Sub LoadClockSettings(ByVal sKey As String)

    'Properties
    Property DisplayDebugColors() As Boolean
    Property AutoSortPlateCylinders() As Boolean
    Property DisplayTooltips() As Boolean
    Property DisplayExitSignals() As Boolean
    Property DisplayInTradeSignals() As Boolean
    Property DisplayNewSignals() As Boolean
    Property DisplayReinforcedSignals() As Boolean

    Property D3DAmbientLight() As Integer

    Property TextColor() As Integer
    Property ControlColor() As Integer
    Property ControlTextColor() As Integer
    Property GridColor() As Integer
    Property SectorColor() As Integer
    Property SectorBodyColor() As Integer
    Property SectorTextColor() As Integer
    Property LongSignalColor() As Integer
    Property ShortSignalColor() As Integer
    Property SectorPlacement() As enuSectorPlacement
    Property SectorMaxRows() As Integer
    Property SectorMaxCols() As Integer
    Property MaxRadius() As Short
    Property GroupSpacingX() As Short
    Property GroupSpacingY() As Short


  Property BackgroundColor() As Integer
  ''' <summary>
  ''' The opacity settings are Singles, one each for the scene, plane, group and chart book.
  ''' </summary>
  Property Opaqueness() As Single
  Property PlaneOpaqueness() As Single
  Property GroupOpaqueness() As Single
  Property ChartBookOpaqueness() As Single
  Property DisplayWorldGrid() As Boolean
  Property TextVisible() As Boolean
  Property FocusListVisible() As Boolean
  Property FocusList2Visible() As Boolean
  Property MouseInfoEnabled() As Boolean
  Property NumBlinkSeconds() As Integer

  ''' <summary>
  ''' The Get form passes back each channel, from 0 to 255, through ByRef Bytes; the Set form takes
  ''' them by value.
  ''' </summary>
  Sub PlaneGetColor(ByRef nR As Byte, ByRef nG As Byte, ByRef nB As Byte)
  Sub PlaneSetColor(ByVal nR As Byte, ByVal nG As Byte, ByVal nB As Byte)
    ''' <summary>
    ''' The colour array is passed ByRef, so the callee works on the caller's array.
    ''' </summary>
    Sub SetTranslateColors(ByRef alColors() As Integer)

    Property CylinderShape() As Short
    Property GroupShape() As Short

    Property BackgroundImageEnabled() As Boolean
    Property BackgroundImage() As String
    Property ControlTexture() As String

    'Readonly properties
    ReadOnly Property PatternPower() As enuPatternPower
    ReadOnly Property FocusListGroupsOnly() As Boolean
    ReadOnly Property FocusList2GroupsOnly() As Boolean

End Interface
