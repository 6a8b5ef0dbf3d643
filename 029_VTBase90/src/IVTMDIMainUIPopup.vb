''' <summary>
''' Declares popup menus under a fixed COM Guid: eight methods, each named for one menu, and
''' properties that get or set one Visible, Enabled or Checked state apiece. Only PopupAlertsMenu
''' receives item states as arguments; the other Popup methods take none, and the states of their
''' items are set through the properties below.
''' </summary>
<Guid("0E47A5D4-C615-4EA0-B969-A3A2481A13C3")> _
Public Interface IVTMDIMainUIPopup
    ''' <summary>
    ''' Nine Booleans, paired Visible/Enabled for each delete-all item after bDeleteEnabled.
    ''' Swapping positional arguments compiles silently.
    ''' </summary>
    Sub PopupAlertsMenu(ByVal bDeleteEnabled As Boolean, ByVal bDeleteAllVisible As Boolean, ByVal bDeleteAllEnabled As Boolean, ByVal bDeleteAllAcknowledgedVisible As Boolean, ByVal bDeleteAllAcknowledgedEnabled As Boolean, ByVal bDeleteAllUnAcknowledgedVisible As Boolean, ByVal bDeleteAllUnAcknowledgedEnabled As Boolean, ByVal bDeleteAllWatchlistItemsVisible As Boolean, ByVal bDeleteAllWatchlistItemsEnabled As Boolean)
    Sub PopupTransformMultiplierMenu()
    Sub PopupPositionsMenu()
    Sub PopupPlaybackMenu()
    Sub PopupFLMenu()
    Sub PopupColumnsMenu()
    Sub PopupChartBookMenu()
    Sub PopupLeadingIndicatorMenu()
    ''' <summary>
    ''' mnuPopupVisible names no single menu, unlike the per-menu Visible properties after it.
    ''' </summary>
    Property mnuPopupVisible() As Boolean
    Property mnuPopupColumnsVisible() As Boolean
    Property mnuPopupPositionsClosePositionVisible() As Boolean
    Property mnuPopupAlertsVisible() As Boolean
    Property mnuPopupChartBookVisible() As Boolean
    Property mnuPopupLeadingIndicatorVisible() As Boolean
    Property mnuPopupPlaybackVisible() As Boolean
    Property mnuPopupTransformMultiplierVisible() As Boolean
    Property mnuPopupPositionsVisible() As Boolean
    ''' <summary>
    ''' The Playback items here are Labmode, with Checked and Visible, and the menu's second
    ''' separator, with Visible.
    ''' </summary>
    Property mnuPopupPlaybackLabmodeChecked() As Boolean
    Property mnuPopupPlaybackSeparator2Visible() As Boolean
    Property mnuPopupPlaybackLabmodeVisible() As Boolean
    Property mnuPopupAddToWatchListEnabled() As Boolean
    Property mnuPopupRenameGroupEnabled() As Boolean
    Property mnuPopupViewOptionChainEnabled() As Boolean
    ''' <summary>
    ''' Trade Basket is the only item here with both a Visible and an Enabled property.
    ''' </summary>
    Property mnuPopupTradeBasketVisible() As Boolean
    Property mnuPopupTradeBasketEnabled() As Boolean
    ''' <summary>
    ''' Leading Indicator items take six Enabled properties, two Checked, then two Visible ones for
    ''' enabling and disabling the Geometry Server.
    ''' </summary>
    Property mnuPopupLeadingIndicatorEnableEnabled() As Boolean
    Property mnuPopupLeadingIndicatorSilenceEnabled() As Boolean
    Property mnuPopupLeadingIndicatorEnableAllEnabled() As Boolean
    Property mnuPopupLeadingIndicatorSilenceAllEnabled() As Boolean
    Property mnuPopupLeadingIndicatorPropertiesEnabled() As Boolean
    Property mnuPopupLeadingIndicatorRemoveClockEnabled() As Boolean
    Property mnuPopupLeadingIndicatorEnableChecked() As Boolean
    Property mnuPopupLeadingIndicatorEnableAllChecked() As Boolean
    Property mnuPopupLeadingIndicatorEnableGeometryServerVisible() As Boolean
    Property mnuPopupLeadingIndicatorDisableGeometryServerVisible() As Boolean
    ''' <summary>
    ''' The Chart Book items rename, delete and copy layout have only Enabled.
    ''' </summary>
    Property mnuPopupChartBookRenameEnabled() As Boolean
    Property mnuPopupChartBookDeleteEnabled() As Boolean
    Property mnuPopupChartBookCopyLayoutEnabled() As Boolean
End Interface
