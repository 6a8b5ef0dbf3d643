Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' A set of numerical constants used by the userinterface to determine the position in the z-order
''' of a visual element
''' </summary>
<Guid("4dbe96cd-3e05-4ce4-8fa8-9f8420bd7889")> _
Public Enum enuZOrder
    ''' <summary>Send to back</summary>
    enuZOrderBack
    ''' <summary>Send to middle</summary>
    enuZOrderMiddle

    ''' <summary>Send to Front after the background layer</summary>
    enuZOrderFront

    ' In newer versions of outlook trades and positions are drawn in front of the Tradesheets
    '   -> Additional zOrder has to be introduced for Trades entries and positions
    ' In 2018 Outlook the Trade entries are drawn behind Strategy, Watchlist, setups, etc countours and only in front of the TradeSheet
    '   -> Change back to three zOrders
    ''' <summary>Send to Front after directly behind the activity layer</summary>
    enuZOrderFrontFront

End Enum
