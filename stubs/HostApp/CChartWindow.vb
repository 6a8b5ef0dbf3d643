''' <summary>
''' A chart window of the host application stand-in (CHostApp): its handle, place and size, the
''' symbol it shows and the look SetupChart gives it. It draws nothing.
''' </summary>
Public Class CChartWindow
    Implements IWindowInfo

    Private ReadOnly moApp As CHostApp
    Private ReadOnly mnHandle As Integer
    Private mnLeft, mnTop As Integer
    Private mnWidth As Integer = 800
    Private mnHeight As Integer = 600
    Private mbClosed As Boolean
    Public Symbol As String = ""
    Public FontName As String = "Arial"
    Public FontSize As Single = 8
    Public ChartType As enuChartType
    Public ColorScheme As enuChartColorScheme

    Public Sub New(ByVal oApp As CHostApp, ByVal nHandle As Integer)
        moApp = oApp
        mnHandle = nHandle
    End Sub

    Public ReadOnly Property Handle() As Integer Implements IWindowInfo.Handle
        Get
            Return mnHandle
        End Get
    End Property

    Public ReadOnly Property Left() As Integer Implements IWindowInfo.Left
        Get
            Return mnLeft
        End Get
    End Property

    Public ReadOnly Property Top() As Integer Implements IWindowInfo.Top
        Get
            Return mnTop
        End Get
    End Property

    Public ReadOnly Property Width() As Integer Implements IWindowInfo.Width
        Get
            Return mnWidth
        End Get
    End Property

    Public ReadOnly Property Height() As Integer Implements IWindowInfo.Height
        Get
            Return mnHeight
        End Get
    End Property

    ''' <summary>The window has no border or caption: its client area is the whole window.</summary>
    Public ReadOnly Property ScaleLeft() As Integer Implements IWindowInfo.ScaleLeft
        Get
            Return 0
        End Get
    End Property

    Public ReadOnly Property ScaleTop() As Integer Implements IWindowInfo.ScaleTop
        Get
            Return 0
        End Get
    End Property

    Public ReadOnly Property ScaleWidth() As Integer Implements IWindowInfo.ScaleWidth
        Get
            Return mnWidth
        End Get
    End Property

    Public ReadOnly Property ScaleHeight() As Integer Implements IWindowInfo.ScaleHeight
        Get
            Return mnHeight
        End Get
    End Property

    Public Sub MoveIt(ByVal nLeft As Integer, ByVal nTop As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer) Implements IWindowInfo.MoveIt
        mnLeft = nLeft
        mnTop = nTop
        mnWidth = nWidth
        mnHeight = nHeight
    End Sub

    Public Sub Refresh() Implements IWindowInfo.Refresh
    End Sub

    Public Sub Close() Implements IWindowInfo.Close
        mbClosed = True
        moApp.Charts.Remove(Me)
    End Sub

    Public Property WindowState() As Short Implements IWindowInfo.WindowState

    Public Property WindowID() As Short Implements IWindowInfo.WindowID

    Public ReadOnly Property IsFormClosed() As Boolean Implements IWindowInfo.IsFormClosed
        Get
            Return mbClosed
        End Get
    End Property

End Class
