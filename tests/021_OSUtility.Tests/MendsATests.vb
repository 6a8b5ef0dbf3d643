Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' Cases for mended faults of the HTTP client, the command-line parser and text printing.
''' </summary>
Public Class MendsATests

    ''' <summary>Lays out one page of the given lines in a body of nHeight pixels.</summary>
    Private Class CPrintProbe
        Inherits CPrintText
        Public ReadOnly Property Line As Integer
            Get
                Return mnLine
            End Get
        End Property
        Public Function PrintPage(ByVal asLines() As String, ByVal nHeight As Integer) As Boolean
            masLines = asLines
            mnLine = 0
            Using oBitmap As New Bitmap(850, 1100), oGraphics As Graphics = Graphics.FromImage(oBitmap)
                Dim e As New PrintPageEventArgs(oGraphics, New Rectangle(75, 75, 700, nHeight), New Rectangle(0, 0, 850, 1100), Nothing)
                Dim fY As Single = 75
                PrintBody(75, fY, e)
                Return e.HasMorePages
            End Using
        End Function
    End Class

    <Fact>
    Public Sub PrintedTextKeepsItsLastLineAndALineTallerThanThePageEnds()
        Dim oPrint As New CPrintProbe()
        Assert.False(oPrint.PrintPage(New String() {"only line"}, 900))
        Assert.Equal(1, oPrint.Line)
        Assert.False(oPrint.PrintPage(New String() {New String("x"c, 30).Replace("x", "x" & vbLf)}, 100))
        Assert.Equal(1, oPrint.Line)
    End Sub

    <Fact>
    Public Sub ASwitchAfterADataArgumentIsNotTakenAsItsData()
        Dim oArgs As New CCommandLineArguments("/path /readonly")
        Dim sInvalid As String = Nothing
        Dim sData As String = Nothing
        oArgs.AddArgument("readonly", False)
        oArgs.AddArgument("path", True)
        Assert.True(oArgs.Parse(False, sInvalid))
        Assert.True(oArgs.Match("readonly"))
        Assert.True(oArgs.Match("path", sData))
        Assert.Equal("", sData)
    End Sub

    <Fact>
    Public Sub ReadURLReportsAFailedRead()
        Dim oListener As New TcpListener(IPAddress.Loopback, 0)
        oListener.Start()
        Dim nPort As Integer = CType(oListener.LocalEndpoint, IPEndPoint).Port
        oListener.Stop()
        Using oInet As New CInet(5, False)
            Dim bError As Boolean = False
            Assert.Equal("", oInet.ReadURL("http://127.0.0.1:" & nPort & "/page", bError))
            Assert.True(bError)
        End Using
    End Sub

End Class
