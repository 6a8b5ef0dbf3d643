' Converts between System.Drawing images, cursors and fonts and the stdole OLE picture and font
' interfaces. Each shared function of the outer class creates a throwaway nested AxHost subclass,
' passes its argument to the matching host method, and returns that method's result. The host
' methods hand the work to AxHost's protected shared conversion helpers. No state is kept between
' calls.
Imports System.Drawing
Imports System.Windows.Forms
Public Class COleConvertor

    ''' <summary>
    ''' Deriving from AxHost is what makes its protected conversion helpers callable. In this file,
    ''' instances are only created inside Using blocks and used for these forwarding calls.
    ''' </summary>
    Friend Class CAxHost
        Inherits System.Windows.Forms.AxHost

        ''' <summary>
        ''' AxHost has no parameterless constructor, so a class id string has to be passed to the
        ''' base.
        ''' </summary>
        Sub New()
            MyBase.New("00000000-0000-0000-0000-000000000000")
        End Sub

        ''' <summary>
        ''' Only this method and IPictureDispFromPicture catch ExternalException, and on such a
        ''' failure they return a new, empty StdPicture instead of throwing. The other host methods
        ''' let every exception reach the caller.
        ''' </summary>
        Function IPictureDispFromCursor(ByVal oCursor As Cursor) As stdole.IPictureDisp
            Try
                ' The helper's result is converted to IPictureDisp on assignment, so a result that
                ' does not implement that interface raises InvalidCastException, which the catch
                ' below does not handle.
                IPictureDispFromCursor = GetIPictureFromCursor(oCursor)
            Catch oEx As Runtime.InteropServices.ExternalException
                IPictureDispFromCursor = New stdole.StdPicture
            End Try
        End Function
        Function IPictureDispFromPicture(ByVal oImage As Image) As stdole.IPictureDisp
            Try
                IPictureDispFromPicture = GetIPictureDispFromPicture(oImage)
            Catch oEx As Runtime.InteropServices.ExternalException
                IPictureDispFromPicture = New stdole.StdPicture
            End Try

        End Function
        Function IPictureFromPicture(ByVal oImage As Image) As stdole.IPicture
            IPictureFromPicture = GetIPictureFromPicture(oImage)
        End Function
        ''' <summary>
        ''' The IPictureDisp and IPicture overloads both forward to the same helper, which accepts
        ''' either form as its argument.
        ''' </summary>
        Function PictureFromIPictureDisp(ByVal oImage As stdole.IPictureDisp) As Image
            PictureFromIPictureDisp = GetPictureFromIPicture(oImage)
        End Function
        Function PictureFromIPicture(ByVal oImage As stdole.IPicture) As Image
            PictureFromIPicture = GetPictureFromIPicture(oImage)
        End Function
        ''' <summary>
        ''' The font conversions have no fallback: any exception from the helper propagates to the
        ''' shared wrapper, whose Using block still disposes the host.
        ''' </summary>
        Function IFontDispFromFont(ByVal oFont As Font) As stdole.IFontDisp
            IFontDispFromFont = GetIFontDispFromFont(oFont)
        End Function
        Function IFontFromFont(ByVal oFont As Font) As stdole.IFont
            IFontFromFont = GetIFontFromFont(oFont)
        End Function
        Function FontFromIFontDisp(ByVal oIFont As stdole.IFontDisp) As Font
            FontFromIFontDisp = GetFontFromIFontDisp(oIFont)
        End Function
        Function FontFromIFont(ByVal oIFont As stdole.IFont) As Font
            FontFromIFont = GetFontFromIFont(oIFont)
        End Function
    End Class
    ''' <summary>
    ''' Each shared wrapper creates a host only to reach the conversion helper, and disposes it
    ''' even when the conversion throws.
    ''' </summary>
    <CLSCompliant(False)> _
    Shared Function IPictureDispFromPicture(ByVal oImage As Image) As stdole.IPictureDisp
        Using oHost As New CAxHost
            IPictureDispFromPicture = oHost.IPictureDispFromPicture(oImage)
        End Using
    End Function
    <CLSCompliant(False)> _
    Shared Function IPictureDispFromCursor(ByVal oCursor As Cursor) As stdole.IPictureDisp
        Using oHost As New CAxHost
            IPictureDispFromCursor = oHost.IPictureDispFromCursor(oCursor)
        End Using
    End Function
    <CLSCompliant(False)> _
    Shared Function IPictureFromPicture(ByVal oImage As Image) As stdole.IPicture
        Using oHost As New CAxHost
            IPictureFromPicture = oHost.IPictureFromPicture(oImage)
        End Using

    End Function
    <CLSCompliant(False)> _
    Shared Function PictureFromIPictureDisp(ByVal oPicture As stdole.IPictureDisp) As Image
        Using oHost As New CAxHost
            PictureFromIPictureDisp = oHost.PictureFromIPictureDisp(oPicture)
        End Using
    End Function
    <CLSCompliant(False)> _
    Shared Function PictureFromIPicture(ByVal oPicture As stdole.IPicture) As Image
        Using oHost As New CAxHost
            PictureFromIPicture = oHost.PictureFromIPicture(oPicture)
        End Using
    End Function
    <CLSCompliant(False)> _
    Shared Function FontFromIFontDisp(ByVal oIFont As stdole.IFontDisp) As Font
        Using oHost As New CAxHost
            FontFromIFontDisp = oHost.FontFromIFontDisp(oIFont)
        End Using
    End Function
    <CLSCompliant(False)> _
    Shared Function FontFromIFont(ByVal oIFont As stdole.IFont) As Font
        Using oHost As New CAxHost
            FontFromIFont = oHost.FontFromIFont(oIFont)
        End Using
    End Function
    <CLSCompliant(False)> _
    Shared Function IFontDispFromFont(ByVal oFont As Font) As stdole.IFontDisp
        Using oHost As New CAxHost
            IFontDispFromFont = oHost.IFontDispFromFont(oFont)
        End Using
    End Function
    <CLSCompliant(False)> _
    Shared Function IFontFromFont(ByVal oFont As Font) As stdole.IFont
        Using oHost As New CAxHost
            IFontFromFont = oHost.IFontFromFont(oFont)
        End Using
    End Function

End Class
