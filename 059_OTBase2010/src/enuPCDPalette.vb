' Indexes the colour slots of a chart palette, one per element such as price, volume, scale,
' gridlines, system plots and signals.
Imports System.Runtime.InteropServices

<Guid("0EDE394A-4595-4D30-BA8C-22DDF3EC870E")> Public Enum enuPCDPalette
  ''' <summary>
  ''' Values are implicit, 0 through 30, so inserting a member mid-list renumbers every later slot.
  ''' </summary>
  enuPalPrice
  enuPalVolume
  enuPalScale
  enuPalScaleText
  enuPalBackground
  enuPalGridlines
  enuPalAsstlines
  enuPalAsstbuytag
  enuPalAsstselltag
  enuPalOverlayplot
  enuPalSysplot1
  enuPalSysplot2
  enuPalSysplot3
  enuPalSysplot4
  enuPalSysplot5
  enuPalBorder
  enuPalSigLong
  enuPalSigShort
  enuPalSigExit
  enuPalSidTxt
  enuPalSidTxtSel
  enuPalPcdMarkBT
  enuPalGraphText
  enuPalGraphLine
  enuPalGraphAlert
  enuPalGraphEights
  enuPalSysGenEntry
  enuPalSysGenExit
  enuPalSysConfirmEntry
  enuPalSysConfirmExit
  enuPalSysBlue
End Enum
