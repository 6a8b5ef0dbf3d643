' Base form for the suite's windows. The constructor and Load both set the embedded icon, which is
' skipped when the command line contains AutoBuilder. Load then registers the form with the global
' goMouse under a per-instance key, switches to DPI scaling, and runs the InitializeNSComponents
' and TranslateForm hooks in that order. FormClosed removes the registration again. goMouse drives
' the cursor through UpdatePointer, which marshals to the UI thread. IWindowInfo exposes the
' form's geometry, with the main menu strip left out of the client area, and a closed flag that
' both close paths set.
Imports System.Windows.Forms
Imports EldeLin.modMain

Public Class frmBase

    Inherits Form
    Implements INSMouseCB
    Implements EldeLin.IWindowInfo


    ''' <summary>
    ''' Shared by every frmBase instance whatever its Name, and advanced after each registration. A
    ''' frmChart then a frmScan registered in turn get the keys frmChart_0 and frmScan_1.
    ''' </summary>
    Private Shared mnUniqueID As Integer


    Protected mnCustomWindowHandle As Integer
    ' Index of Configuration ( Profile ). Has nothing to do with this
    ' products WindowIndex as in Master Chart, Formula Analyzer, etc. 
    Protected mnWindowID As Short

    ' We only add an INSMouseCB interface, if our windows is actually created with this.
    Private mbAddNotify As Boolean

    ''' <summary>
    ''' The key given to goMouse.AddNotify; the same string must reach RemoveNotify on close.
    ''' </summary>
    Private msUniqueID As String

    ''' <summary>
    ''' Set by the FormClosed handler (only for a registered form) and by IWindowInfo.Close, then
    ''' read back through IsFormClosed.
    ''' </summary>
    Protected mbClosed As Boolean

    ' Enables/disables read-only
    Protected mbBlockReadOnly As Boolean

#Region "Public Methods"

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        SetIcon()
        mbClosed = False
    End Sub

    ''' <summary>
    ''' Command() is the process command line, and the text compare is case-insensitive. Any
    ''' exception while loading the icon is caught, and the form keeps the icon it already had.
    ''' </summary>
    Public Sub SetIcon()
        ' Icon
        Dim oStream As IO.Stream
        ' Created only to reach its assembly, which holds the EldeLin.Form.ico resource.
        Dim oCommonLib As New CBaseLib ' Any VT Object will do to get to the initial ( base ) class


        If InStr(Command(), "AutoBuilder", CompareMethod.Text) > 0 Then
            ' If we are in an automated application, we do not want to interfere with any user interaction.
        Else
            Try
                ' Icon stream is found in the Commons, here in the same namespaces so that we can always find it
                oStream = oCommonLib.GetType.Assembly.GetManifestResourceStream("EldeLin.Form.ico")
                Me.Icon = New System.Drawing.Icon(oStream)
            Catch ex As Exception

            End Try
        End If

    End Sub

    Protected Overridable Sub InitializeNSComponents()

    End Sub

    Public Overridable Property BlockReadOnly() As Boolean
        Get
            Return mbBlockReadOnly
        End Get
        Set(ByVal Value As Boolean)
            mbBlockReadOnly = Value
        End Set
    End Property

    Protected Overridable Sub TranslateForm()
        ' should translate your form     
    End Sub

#End Region

#Region "Public Test Methods"
    Public Sub TestTranslation()
        TranslateForm()

    End Sub
#End Region

#Region "Private Event Handlers"

    Private Sub frmBase_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetIcon()

        If Me.DesignMode = False And goMouse IsNot Nothing Then
            msUniqueID = Me.Name & "_" & mnUniqueID
            goMouse.AddNotify(Me, msUniqueID)
            ' Remembered so the close handler unregisters only a form that was actually
            ' registered.
            mbAddNotify = True

            ' Advanced only after a registration, so unregistered forms use up no number.
            mnUniqueID += 1
        End If

        ' Get us to the right scaling
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi

        ' Runs before TranslateForm so the translation finds the components already created.
        InitializeNSComponents()

        ' translations are according to the CommonDialog class
        TranslateForm()

    End Sub

    Private Sub frmBase_Closed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles MyBase.FormClosed
        ' FormClosed runs once, and mbAddNotify is cleared so a second removal cannot happen.
        If mbAddNotify AndAlso Me.DesignMode = False AndAlso goMouse IsNot Nothing Then
            goMouse.RemoveNotify(msUniqueID)
            mbClosed = True
            mbAddNotify = False
        End If
    End Sub

#End Region

#Region "Implementation for INSMouseCB"

    ''' <summary>
    ''' Does nothing until the window handle exists. Off the UI thread, Invoke runs SetMousePointer
    ''' synchronously on the form's thread and blocks the caller until it returns.
    ''' </summary>
    Public Sub UpdatePointer(ByVal nPointer As enuMousePointers) Implements INSMouseCB.UpdatePointer
        ' In case we are invoked from VBScript, ( Formula Analyzer)
        ' a different thread ( as does the Formula Analyzer ) 
        ' results in an exception, therefore we need to make sure
        ' that we mean it! - Handle *= created in Load 
        ' event is not sufficient.
        If Me.IsHandleCreated Then
            If Me.InvokeRequired Then
                Dim oCallBack As New delSetMousePointer(AddressOf SetMousePointer)
                Me.Invoke(oCallBack, New Object() {nPointer})
            Else
                SetMousePointer(nPointer)
            End If
        End If
    End Sub

    Private Delegate Sub delSetMousePointer(ByVal nPointer As enuMousePointers)
    Private Sub SetMousePointer(ByVal nPointer As enuMousePointers)
        Me.Cursor = ConvertMousePointerToCursor(nPointer)
    End Sub

    ''' <summary>
    ''' enuCustom has no Cursor of its own and gives Cursors.Default, as any value not listed does.
    ''' </summary>
    Public Shared Function ConvertMousePointerToCursor(ByVal nPointer As enuMousePointers) As Cursor
        Select Case nPointer
            Case enuMousePointers.enuArrow
                Return Cursors.Arrow
            Case enuMousePointers.enuArrowHourGlass
                Return Cursors.AppStarting
            Case enuMousePointers.enuArrowQuestion
                Return Cursors.Help
            Case enuMousePointers.enuCrossHair
                Return Cursors.Cross
            Case enuMousePointers.enuCustom
                Return Cursors.Default
            Case enuMousePointers.enuDefault
                Return Cursors.Default
            Case enuMousePointers.enuHourGlass
                Return Cursors.WaitCursor
            Case enuMousePointers.enuUpArrow
                Return Cursors.UpArrow
            Case enuMousePointers.enuIBeam
                Return Cursors.IBeam
            Case enuMousePointers.enuNoDrop
                Return Cursors.No
            Case enuMousePointers.enuSizeAll
                Return Cursors.SizeAll
            Case enuMousePointers.enuSizeNESW
                Return Cursors.SizeNESW
            Case enuMousePointers.enuSizeNS
                Return Cursors.SizeNS
            Case enuMousePointers.enuSizeNWSE
                Return Cursors.SizeNWSE
            Case enuMousePointers.enuSizeWE
                Return Cursors.SizeWE
            Case Else
                Return Cursors.Default
        End Select
    End Function

    ''' <summary>
    ''' A cursor not in this list, such as a custom one, gives enuDefault. Converting enuCustom to a
    ''' cursor and back therefore yields enuDefault, not enuCustom.
    ''' </summary>
    Public Shared Function ConvertCursorToMousePointer(ByVal oCursor As Cursor) As enuMousePointers
        ' Note: This is required to do the opposite in the Cursor translation in the TxApp.PreFilterMessage routine.

        Select Case oCursor
            Case Cursors.Arrow
                Return enuMousePointers.enuArrow
            Case Cursors.AppStarting
                Return enuMousePointers.enuArrowHourGlass
            Case Cursors.Help
                Return enuMousePointers.enuArrowQuestion
            Case Cursors.Cross
                Return enuMousePointers.enuCrossHair
            Case Cursors.Default
                Return enuMousePointers.enuDefault
            Case Cursors.WaitCursor
                Return enuMousePointers.enuHourGlass
            Case Cursors.UpArrow
                Return enuMousePointers.enuUpArrow
            Case Cursors.IBeam
                Return enuMousePointers.enuIBeam
            Case Cursors.No
                Return enuMousePointers.enuNoDrop
            Case Cursors.SizeAll
                Return enuMousePointers.enuSizeAll
            Case Cursors.SizeNESW
                Return enuMousePointers.enuSizeNESW
            Case Cursors.SizeNS
                Return enuMousePointers.enuSizeNS
            Case Cursors.SizeNWSE
                Return enuMousePointers.enuSizeNWSE
            Case Cursors.SizeWE
                Return enuMousePointers.enuSizeWE
            Case Else
                ' Resets to Default
                Return enuMousePointers.enuDefault
        End Select

    End Function


#End Region


#Region "IWindowInfo Interface Implementation"
    Private ReadOnly Property IWindowInfo_Handle() As Integer Implements IWindowInfo.Handle
        Get
            ' The window handle narrowed to a 32-bit integer for the interface.
            Return Me.Handle.ToInt32()
        End Get
    End Property

    Private ReadOnly Property IWindowInfo_Left() As Integer Implements IWindowInfo.Left
        Get
            Return Me.Left
        End Get
    End Property

    Private ReadOnly Property IWindowInfo_Top() As Integer Implements IWindowInfo.Top
        Get
            Return Me.Top
        End Get
    End Property

    Private ReadOnly Property IWindowInfo_Width() As Integer Implements IWindowInfo.Width
        Get
            Return Me.Width
        End Get
    End Property

    Private ReadOnly Property IWindowInfo_Height() As Integer Implements IWindowInfo.Height
        Get
            Return Me.Height
        End Get
    End Property

    Private ReadOnly Property IWindowInfo_ScaleLeft() As Integer Implements IWindowInfo.ScaleLeft
        Get
            Return Me.ClientRectangle.Left
        End Get
    End Property

    Private ReadOnly Property IWindowInfo_ScaleTop() As Integer Implements IWindowInfo.ScaleTop
        Get
            ' ScaleTop and ScaleHeight describe the client area below the main menu strip. With
            ' ClientRectangle.Top 0, height 400 and a 24-pixel menu, ScaleTop is 24 and
            ' ScaleHeight is 376. Other strips are not subtracted.
            If MainMenuStrip Is Nothing Then
                Return Me.ClientRectangle.Top
            Else
                Return Me.ClientRectangle.Top + Me.MainMenuStrip.Height
            End If
        End Get
    End Property

    Private ReadOnly Property IWindowInfo_ScaleWidth() As Integer Implements IWindowInfo.ScaleWidth
        Get
            Return Me.ClientRectangle.Width
        End Get
    End Property

    Private ReadOnly Property IWindowInfo_ScaleHeight() As Integer Implements IWindowInfo.ScaleHeight
        Get
            If MainMenuStrip Is Nothing Then
                Return Me.ClientRectangle.Height
            Else
                Return Me.ClientRectangle.Height - Me.MainMenuStrip.Height
            End If
        End Get
    End Property

    ''' <summary>
    ''' The value passed both ways is the numeric FormWindowState, converted implicitly.
    ''' </summary>
    Private Property IWindowInfo_WindowState() As System.Int16 Implements IWindowInfo.WindowState
        Get
            Return Me.WindowState
        End Get
        Set(ByVal value As System.Int16)
            Me.WindowState = value
        End Set
    End Property

    Private Sub IWindowInfo_Refresh() Implements IWindowInfo.Refresh
        Me.Refresh()
    End Sub

    Private Sub IWindowInfo_Close() Implements IWindowInfo.Close
        ' Set before Close so IsFormClosed reports true even for a form that never registered with
        ' goMouse, where the FormClosed handler leaves the flag alone.
        mbClosed = True

        Me.Close()
    End Sub

    Private Sub IWindowInfo_MoveIt(ByVal nLeft As Integer, ByVal nTop As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer) Implements IWindowInfo.MoveIt
        ' Location is set before Size, so the form moves first and then resizes.
        Me.Location = New Point(nLeft, nTop)
        Me.Size = New Size(nWidth, nHeight)
    End Sub

    Private Property IWindowInfo_WindowID() As Short Implements IWindowInfo.WindowID
        Get
            Return mnWindowID

        End Get
        Set(ByVal Value As Short)
            mnWindowID = Value
        End Set
    End Property

    Private ReadOnly Property IWindowInfo_IsFormClosed() As Boolean Implements IWindowInfo.IsFormClosed
        Get
            Return mbClosed
        End Get
    End Property
#End Region

End Class
