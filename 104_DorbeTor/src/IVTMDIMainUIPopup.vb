' Declares how callers open context menus and read or set the state of individual menu items. The
' interface only declares members, so all behaviour rests with whatever class implements it.
' Parameterless Subs open each named popup, and Boolean properties expose each item's state.
' Option Strict Off lets callers bind to these members late and convert values implicitly.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' The Guid is the COM identity of the popup-menu interface. Keep member order stable.
''' </summary>
<Guid("F860D77E-9210-45FF-9DC4-ADFADD4A0464")> _
Public Interface IVTMDIMainUIPopup
  'Popup menus
  Sub PopupAlertsMenu(ByVal bDeleteEnabled As Boolean, ByVal bDeleteAllVisible As Boolean, ByVal bDeleteAllEnabled As Boolean, ByVal bDeleteAllAcknowledgedVisible As Boolean, ByVal bDeleteAllAcknowledgedEnabled As Boolean, ByVal bDeleteAllUnAcknowledgedVisible As Boolean, ByVal bDeleteAllUnAcknowledgedEnabled As Boolean, ByVal bDeleteAllWatchlistItemsVisible As Boolean, ByVal bDeleteAllWatchlistItemsEnabled As Boolean)
  ''' <summary>
  ''' Unlike PopupAlertsMenu, which takes its item states as arguments, these popups take none, so
  ''' the properties below are the only way this interface offers to adjust their items.
  ''' </summary>
  Sub PopupTransformMultiplierMenu()
  Sub PopupPositionsMenu()
  Sub PopupPlaybackMenu()
  Sub PopupFLMenu()
  Sub PopupColumnsMenu()
  Sub PopupChartBookMenu()
  Sub PopupLeadingIndicatorMenu()

  ''' <summary>
  ''' The suffix names the menu item property each member exposes: Visible, Enabled or Checked.
  ''' </summary>
  Property mnuPopupVisible() As Boolean
  ''' <summary>
  ''' Each property is declared neither ReadOnly nor WriteOnly, so every item state here can be both
  ''' read and written.
  ''' </summary>
  Property mnuPopupColumnsVisible() As Boolean
  Property mnuPopupPlotVisible() As Boolean
  Property mnuPopupAddOptionsVisible() As Boolean
  Property mnuPopupAddToWatchListVisible() As Boolean
  Property mnuPopupAddAlertVisible() As Boolean
  Property mnuPopupRenameGroupVisible() As Boolean
  Property mnuPopupRemoveSymbolVisible() As Boolean
  Property mnuPopupBuildGroupForSymbolVisible() As Boolean
  Property mnuPopupShowDataSourceVisible() As Boolean
  Property mnuPopupReloadDataVisible() As Boolean
  Property mnuPopupTradeBasketVisible() As Boolean
  Property mnuPopupPositionsClosePositionVisible() As Boolean
  Property mnuPopupPasteSymbolsThisGroupVisible() As Boolean
  Property mnuPopupAlertsVisible() As Boolean
  Property mnuPopupChartBookVisible() As Boolean
  Property mnuPopupLeadingIndicatorVisible() As Boolean
  Property mnuPopupPlaybackVisible() As Boolean
  Property mnuPopupTransformMultiplierVisible() As Boolean
  Property mnuPopupDeleteSectorVisible() As Boolean
  Property mnuPopupRenameSectorVisible() As Boolean
  Property mnuPopupPositionsVisible() As Boolean
  ''' <summary>
  ''' Labmode has both a Checked and a Visible property, along with its separator's visibility.
  ''' </summary>
  Property mnuPopupPlaybackLabmodeChecked() As Boolean
  ''' <summary>
  ''' The separator's visibility is its own property, apart from Labmode's, so hiding Labmode
  ''' through this interface does not also hide the separator.
  ''' </summary>
  Property mnuPopupPlaybackSeparator2Visible() As Boolean
  Property mnuPopupPlaybackLabmodeVisible() As Boolean
    ''' <summary>
    ''' These Enabled properties are separate from the Visible ones above for the same items, such
    ''' as AddToWatchList, so an item can be visible yet disabled.
    ''' </summary>
    Property mnuPopupAddToWatchListEnabled() As Boolean
    Property mnuPopupRenameGroupEnabled() As Boolean
    Property mnuPopupViewOptionChainEnabled() As Boolean
    ''' <summary>
    ''' Visual Basic identifiers are case-insensitive, so the casing of Addoptions does not matter
    ''' when callers bind to it.
    ''' </summary>
    Property mnuPopupAddoptionsEnabled() As Boolean
  Property mnuPopupTradeBasketEnabled() As Boolean

  Property mnuPopupLeadingIndicatorEnableEnabled() As Boolean
  Property mnuPopupLeadingIndicatorSilenceEnabled() As Boolean
  Property mnuPopupLeadingIndicatorEnableAllEnabled() As Boolean
  Property mnuPopupLeadingIndicatorSilenceAllEnabled() As Boolean
  Property mnuPopupLeadingIndicatorPropertiesEnabled() As Boolean
  Property mnuPopupLeadingIndicatorRemoveClockEnabled() As Boolean
  ''' <summary>
  ''' The Enable and Enable All items expose Checked as well as Enabled.
  ''' </summary>
  Property mnuPopupLeadingIndicatorEnableChecked() As Boolean
  Property mnuPopupLeadingIndicatorEnableAllChecked() As Boolean
  ''' <summary>
  ''' Enable and Disable GeometryServer each have their own Visible property, so both, either or
  ''' neither can be shown.
  ''' </summary>
  Property mnuPopupLeadingIndicatorEnableGeometryServerVisible() As Boolean
  Property mnuPopupLeadingIndicatorDisableGeometryServerVisible() As Boolean

  Property mnuPopupChartBookRenameEnabled() As Boolean
  Property mnuPopupChartBookDeleteEnabled() As Boolean
  Property mnuPopupChartBookCopyLayoutEnabled() As Boolean
  ''' <summary>
  ''' New members can go after this one, which leaves the existing order unchanged.
  ''' </summary>
  Property mnuPopupPositionsPlotAllFloatingChartsVisible() As Boolean

End Interface
