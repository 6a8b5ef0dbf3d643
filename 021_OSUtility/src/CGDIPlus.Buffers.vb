' The primitive records that CGDIPlus keeps in its drawing buffers and its texture list, with the
' fields the drawing methods fill and the render code reads.
Partial Public Class CGDIPlus

    ''' <summary>
    ''' Fields declared with Dim in a Structure are Public, so CGDIPlus reads and writes them
    ''' directly. Each record is a value type, so taking one out of an array copies it, and changes
    ''' must be written back by index.
    ''' </summary>
    Private Structure TypeLineBuffer
        Dim fX1 As Single
        Dim fY1 As Single
        Dim fX2 As Single
        Dim fY2 As Single
        Dim oColor As System.Drawing.Color
        Dim nLineStyle As EldeLin.enuLineStyle
        Dim nLineWidth As Integer
        Dim nFlags As Short
        Dim bXOR As Boolean
    End Structure

    Private Structure TypeTextBuffer
        Dim sText As String
        Dim fX As Single
        Dim fY As Single
        Dim fWidth As Single
        Dim fHeight As Single
        Dim nFormat As EldeLin.enuTextFormat
        Dim oColor As System.Drawing.Color
        ''' <summary>
        ''' Font is a reference type, so copies of this record share one Font object; the same holds
        ''' for oImage in TypeTexture.
        ''' </summary>
        Dim oFont As System.Drawing.Font
    End Structure

    Private Structure TypeTextureBuffer
        ''' <summary>
        ''' Index into matTextures.
        ''' </summary>
        Dim nTextureID As Integer
        Dim fTU1 As Single
        Dim fTV1 As Single
        Dim fTU2 As Single
        Dim fTV2 As Single
        Dim fOffsetX As Single
        Dim fOffsetY As Single
        Dim fX As Single
        Dim fY As Single
    End Structure

    Private Structure TypeTexture
        Dim sPath As String
        Dim oTransparentColor As System.Drawing.Color
        Dim nBitmapPixelSize As Short
        Dim oImage As System.Drawing.Image
    End Structure

    Private Structure TypePolyLineBuffer
        ''' <summary>
        ''' Copying this record copies only the array references, so two copies share and change the
        ''' same coordinates. The point count is stored apart from the arrays' lengths.
        ''' </summary>
        Dim afX() As Single
        Dim afY() As Single
        Dim nNumPoints As Integer
        Dim oLineColor As System.Drawing.Color
        Dim nLineStyle As EldeLin.enuLineStyle
    End Structure

    Private Structure TypePolyLineWithColorsBuffer
        Dim afX() As Single
        Dim afY() As Single
        ''' <summary>
        ''' One color array beside the coordinate arrays; the type itself does not tie their lengths
        ''' together.
        ''' </summary>
        Dim aoLineColor() As System.Drawing.Color
        Dim nNumPoints As Integer
        Dim nLineStyle As EldeLin.enuLineStyle
    End Structure

    Private Structure TypePolygonBuffer
        Dim afX() As Single
        Dim afY() As Single
        Dim nNumPoints As Integer
        Dim oLineColor As System.Drawing.Color
        Dim oFillColor As System.Drawing.Color
    End Structure

    Private Structure TypeEllipseBuffer
        Dim fLeft As Single
        Dim fTop As Single
        Dim fRight As Single
        Dim fBottom As Single
        Dim oLineColor As System.Drawing.Color
        Dim oFillColor As System.Drawing.Color
    End Structure

    Private Structure TypeSineWaveBuffer
        Dim fLeft As Single
        Dim fTop As Single
        Dim fRight As Single
        Dim fBottom As Single
        Dim fAmplitude As Single
        Dim fFrequency As Single
        Dim oLineColor As System.Drawing.Color
        Dim nLineStyle As EldeLin.enuLineStyle
    End Structure

    Private Structure TypeArcBuffer
        Dim fLeft As Single
        Dim fTop As Single
        Dim fRight As Single
        Dim fBottom As Single
        Dim fStartingAngle As Single
        Dim fEndingAngle As Single
        Dim oLineColor As System.Drawing.Color
        Dim nLineStyle As EldeLin.enuLineStyle
    End Structure

    Private Structure TypeClipTextBuffer
        Dim fX As Single
        Dim fY As Single
        Dim sText As String
        ''' <summary>
        ''' RectangleF is a structure, so the clip rectangle is copied along with the record.
        ''' </summary>
        Dim tClipRect As System.Drawing.RectangleF
        Dim oColor As System.Drawing.Color
        Dim oFont As System.Drawing.Font
    End Structure

    ''' <summary>
    ''' Declared without bounds, so it is Nothing until it is sized; reading an element before that
    ''' throws a NullReferenceException.
    ''' </summary>
    Private matTextures() As TypeTexture

End Class
