''' <summary>
''' Exposes display settings as properties, with calls to load and save preferences, load clock
''' settings by key, set up the transform UI and render; the Guid attribute fixes its COM identity.
''' </summary>
<Guid("DB15965C-E288-4346-85EE-8F08248908A7")> _
Public Interface IVTUserInterface
    ReadOnly Property PatternPower() As enuPatternPower
    ReadOnly Property FocusListGroupsOnly() As Boolean
    ReadOnly Property FocusList2GroupsOnly() As Boolean
    Sub LoadUserPreferences()
    Sub SaveUserPreferences()
    Sub InitializeTransformUI(ByVal bCreateControls As Boolean)
    ''' <summary>
    ''' The meaning of the returned Integer is defined by the implementation.
    ''' </summary>
    Function Render() As Integer
    Sub LoadClockSettings(ByVal sKey As String)
    Property DisplayDebugColors() As Boolean
    Property AutoSortPlateCylinders() As Boolean
    Property DisplayTooltips() As Boolean
    Property DisplayExitSignals() As Boolean
    Property DisplayInTradeSignals() As Boolean
    Property DisplayNewSignals() As Boolean
    Property DisplayReinforcedSignals() As Boolean
    Property D3DAmbientLight() As Integer
    Property TextColor() As Integer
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
    ''' Each colour part comes back through a ByRef Byte in the range 0 to 255; PlaneSetColor takes
    ''' the parts by value.
    ''' </summary>
    Sub PlaneGetColor(ByRef nR As Byte, ByRef nG As Byte, ByRef nB As Byte)
    Sub PlaneSetColor(ByVal nR As Byte, ByVal nG As Byte, ByVal nB As Byte)
    ''' <summary>
    ''' The array is passed ByRef, so the implementation may replace the caller's array.
    ''' </summary>
    Sub SetTranslateColors(ByRef alColors() As System.Int32)
End Interface
