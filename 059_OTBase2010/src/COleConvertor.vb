''' <summary>
''' Converts between .NET Image, Cursor and Font objects and the OLE stdole picture and font
''' interfaces. Each public shared method creates a CAxHost in a Using block and forwards to the
''' instance method of the same name. That method calls AxHost's shared helper and casts the result.
''' No state is shared between calls. Errors reach the caller, except that the two conversions
''' producing IPictureDisp return a new StdPicture on ExternalException.
''' </summary>
Public Class COleConvertor
  ''' <summary>
  ''' The stdole interop types in the signature are not marked CLS-compliant, so the member is
  ''' flagged as non-compliant.
  ''' </summary>
  <CLSCompliant(False)> _
  Public Shared Function IPictureDispFromPicture(ByVal oImage As Image) As stdole.IPictureDisp
    ' The Using block disposes the host even when the conversion throws. The assigned return value
    ' is handed back after disposal.
    Using c As New CAxHost
      IPictureDispFromPicture = c.IPictureDispFromPicture(oImage)
    End Using
  End Function
  <CLSCompliant(False)> _
  Public Shared Function IPictureDispFromCursor(ByVal oCursor As Cursor) As stdole.IPictureDisp
    Using c As New CAxHost
      IPictureDispFromCursor = c.IPictureDispFromCursor(oCursor)
    End Using
  End Function
  <CLSCompliant(False)> _
  Public Shared Function IPictureFromPicture(ByVal oImage As Image) As stdole.IPicture
    Using c As New CAxHost
      IPictureFromPicture = c.IPictureFromPicture(oImage)
    End Using
  End Function
  <CLSCompliant(False)> _
  Public Shared Function PictureFromIPictureDisp(ByVal oPicture As stdole.IPictureDisp) As Image
    Using c As New CAxHost
      PictureFromIPictureDisp = c.PictureFromIPictureDisp(oPicture)
    End Using
  End Function
  <CLSCompliant(False)> _
  Public Shared Function PictureFromIPicture(ByVal oPicture As stdole.IPicture) As Image
    Using c As New CAxHost
      PictureFromIPicture = c.PictureFromIPicture(oPicture)
    End Using
  End Function
  <CLSCompliant(False)> _
  Public Shared Function FontFromIFontDisp(ByVal oIFont As stdole.IFontDisp) As Font
    Using oAx As New CAxHost
      FontFromIFontDisp = oAx.FontFromIFontDisp(oIFont)
    End Using
  End Function
  <CLSCompliant(False)> _
  Public Shared Function FontFromIFont(ByVal oIFont As stdole.IFont) As Font
    Using oAx As New CAxHost
      FontFromIFont = oAx.FontFromIFont(oIFont)
    End Using
  End Function
  <CLSCompliant(False)> _
  Public Shared Function IFontDispFromFont(ByVal oFont As Font) As stdole.IFontDisp
    Using oAx As New CAxHost
      IFontDispFromFont = oAx.IFontDispFromFont(oFont)
    End Using
  End Function
  <CLSCompliant(False)> _
  Public Shared Function IFontFromFont(ByVal oFont As Font) As stdole.IFont
    Using oAx As New CAxHost
      IFontFromFont = oAx.IFontFromFont(oFont)
    End Using
  End Function
  ''' <summary>
  ''' Exists only to reach AxHost's protected shared conversion helpers. Each instance is created
  ''' for one call and then disposed.
  ''' </summary>
  Friend Class CAxHost
    Inherits AxHost

    Sub New()
      ' AxHost has no parameterless constructor, so a CLSID string must be passed even though only
      ' the shared helpers are used.
      MyBase.New("00000000-0000-0000-0000-000000000000")
    End Sub

    ''' <summary>
    ''' A cursor that fails to convert yields an empty picture instead of an exception. The font and
    ''' IPicture conversions below let errors propagate.
    ''' </summary>
    Public Function IPictureDispFromCursor(ByVal oCursor As Cursor) As stdole.IPictureDisp
      Try
        ' The helper returns Object. CType asks the COM object for IPictureDisp, and a failed cast
        ' raises InvalidCastException, which this handler does not catch.
        IPictureDispFromCursor = CType(AxHost.GetIPictureFromCursor(oCursor), stdole.IPictureDisp)
      Catch tE As Runtime.InteropServices.ExternalException
        ' An empty picture object is returned instead of Nothing, so callers get a usable
        ' interface.
        IPictureDispFromCursor = New stdole.StdPictureClass
      End Try
    End Function
    Public Function IPictureDispFromPicture(ByVal oImage As Image) As stdole.IPictureDisp
      Try
        ' This uses the same ExternalException fallback as the cursor conversion above.
        IPictureDispFromPicture = CType(AxHost.GetIPictureDispFromPicture(oImage), stdole.IPictureDisp)
      Catch tE As Runtime.InteropServices.ExternalException
        IPictureDispFromPicture = New stdole.StdPictureClass
      End Try
    End Function
    Public Function IPictureFromPicture(ByVal oImage As Image) As stdole.IPicture
      ' There is no handler here, so COM failures and cast errors go to the caller.
      IPictureFromPicture = CType(AxHost.GetIPictureFromPicture(oImage), stdole.IPicture)
    End Function
    Public Function PictureFromIPictureDisp(ByVal oImage As stdole.IPictureDisp) As Image
      ' GetPictureFromIPicture takes an Object, so the dispatch interface works here as well as
      ' IPicture.
      PictureFromIPictureDisp = AxHost.GetPictureFromIPicture(oImage)
    End Function
    Public Function PictureFromIPicture(ByVal oImage As stdole.IPicture) As Image
      PictureFromIPicture = AxHost.GetPictureFromIPicture(oImage)
    End Function
    Public Function IFontDispFromFont(ByVal oFont As Font) As stdole.IFontDisp
      ' The helper returns Object, so the result is cast to the typed IFontDisp interface.
      IFontDispFromFont = CType(AxHost.GetIFontDispFromFont(oFont), stdole.IFontDisp)
    End Function
    Public Function IFontFromFont(ByVal oFont As Font) As stdole.IFont
      IFontFromFont = CType(AxHost.GetIFontFromFont(oFont), stdole.IFont)
    End Function
    Public Function FontFromIFontDisp(ByVal oIFont As stdole.IFontDisp) As Font
      FontFromIFontDisp = AxHost.GetFontFromIFontDisp(oIFont)
    End Function
    Public Function FontFromIFont(ByVal oIFont As stdole.IFont) As Font
      FontFromIFont = AxHost.GetFontFromIFont(oIFont)
    End Function
  End Class  'CAxHost
End Class  'COleConvertor
