' Wraps a tree of CMenuItem objects in a WinForms ContextMenu, shows it, and reports item clicks
' as a single Click event. Initialize has to run before either Show overload: it copies the
' top-level MenuItems into a new ContextMenu and attaches Menu_Click to every CMenuItem in the
' tree. The hWnd overload moves a zero-size child control into that window, opens the menu at it,
' and stores the tab index and scale. Menu_Click adds those stored values to every Click it
' raises. Dispose releases the menu, the item tree and the child control.
Imports EldeLin
Imports OSUtility.CStrategyBlockUtils
Imports System.Windows.Forms
Imports System.Runtime.InteropServices

<ComClass("2BC67693-94AF-4685-A745-F855482E5859", "99218ED3-A6C3-4E79-B633-7D4E14657C82", "ECAA4DC9-CDDA-49D2-BB63-8995575DB73C")> _
Public Class CContextMenu
    Implements IDisposable

    ''' <summary>
    ''' Zero-size placeholder that the hWnd overload of Show moves into the given window, so the
    ''' menu has a WinForms control to open against; it is created with the instance and released in
    ''' Dispose.
    ''' </summary>
    Private moDummyCtl As New Control
    Private moMenuItem As CMenuItem
    Private moContextMenu As ContextMenu
    
    Private mnTabIndex As Integer
    Private msScale As String

    'PUBLIC INTERFACE MODULE
    
    Public Event Click(ByVal sParentId As String, ByVal sId As String, ByVal nTabIndex As Integer, ByVal sScale As String)
    
    ''' <summary>
    ''' Returns the tree passed to Initialize, or Nothing before Initialize and after Dispose.
    ''' </summary>
    Public ReadOnly Property Menu() As CMenuItem
        Get
            Dim sPD As String = ""
            Try
                Menu = moMenuItem
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sPD)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sPD, False)
            End Try
        End Get
    End Property
    
    ''' <summary>
    ''' Both Show overloads use the ContextMenu built here, so this must run first; exceptions the
    ''' filter accepts are logged, and any others propagate to the caller.
    ''' </summary>
    Public Sub Initialize(ByVal oMenu As CMenuItem)
        Dim sPD As String = ""
        Try
            moMenuItem = oMenu
            ' Sized to Count - 1 so the array holds exactly the top-level items; a menu with no
            ' items gives a zero-length array and an empty ContextMenu.
            Dim oMenuItems(oMenu.Menu.MenuItems.Count - 1) As MenuItem
            oMenu.Menu.MenuItems.CopyTo(oMenuItems, 0)
            moContextMenu = New ContextMenu(oMenuItems)
            ' Hooks the whole tree, not just the top level, so a click on any nested item also
            ' reaches Menu_Click.
            AddItemClickHandlers(moMenuItem)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sPD)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sPD, False)
        End Try
    End Sub
    
    Public Sub Show(ByVal hWnd As IntPtr, ByVal nX As Integer, ByVal nY As Integer, ByVal nTabIndex As Integer, ByVal sScale As String)
        Dim sPD As String = ""
        Try
            ' Moving the dummy control into the window given by hWnd lets a managed menu open over
            ' a window that has no WinForms control of its own; nX and nY are then positions
            ' inside that window.
            Call SetParent(moDummyCtl.Handle, hWnd)
            moDummyCtl.Size = New System.Drawing.Size(0, 0)
            moDummyCtl.Location = New System.Drawing.Point(nX, nY)
            ' The menu opens at the dummy control's origin, which is at nX, nY; the zero size
            ' keeps the control itself invisible.
            moContextMenu.Show(moDummyCtl, New System.Drawing.Point(0, 0))
            ' Stored for Menu_Click, which attaches these values to every Click raised after this
            ' point.
            mnTabIndex = nTabIndex
            msScale = sScale
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sPD)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sPD, False)
        End Try
    End Sub
    
    ''' <summary>
    ''' Opens the menu relative to an existing control. Tab index and scale are not updated here, so
    ''' Click carries the values from the last hWnd Show, or 0 and Nothing if there was none.
    ''' </summary>
    Public Sub Show(ByVal oCtl As Control, ByVal nX As Integer, ByVal nY As Integer)
        Dim sPD As String = ""
        Try
            moContextMenu.Show(oCtl, New System.Drawing.Point(nX, nY))
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sPD)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sPD, False)
        End Try
    End Sub

    Private Sub AddItemClickHandlers(ByVal oMenu As CMenuItem)
        ' Recurses through Items.Values so every descendant's Click is routed to the same handler.
        AddHandler oMenu.Click, AddressOf Menu_Click
        Dim oSubMenu As CMenuItem
        For Each oSubMenu In oMenu.Items.Values
            Call AddItemClickHandlers(oSubMenu)
        Next
    End Sub
    
    ''' <summary>
    ''' Releases the menu, the item tree and the dummy control in that order; each field is set to
    ''' Nothing, so a second Dispose call does nothing.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dim sPD As String = ""
        Try
            If moContextMenu IsNot Nothing Then
                moContextMenu.Dispose()
                moContextMenu = Nothing
            End If
            If Not moMenuItem Is Nothing Then
                moMenuItem.Dispose()
                moMenuItem = Nothing
            End If
            If moDummyCtl IsNot Nothing Then
                moDummyCtl.Dispose()
                moDummyCtl = Nothing
            End If
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sPD)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sPD, False)
        End Try
    End Sub
    
    Private Sub Menu_Click(ByVal sParentId As String, ByVal sId As String)
        Dim sPD As String = ""
        Try
            ' Forwards the clicked item's ids together with the stored tab index and scale;
            ' handlers run inside this Try, so exceptions the filter accepts are logged and do not
            ' escape to the menu.
            RaiseEvent Click(sParentId, sId, mnTabIndex, msScale)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sPD)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sPD, False)
        End Try
    End Sub

End Class
