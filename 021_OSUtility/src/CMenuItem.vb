' Wraps a Windows Forms MenuItem so it can be used from COM, keeping this object's child items in
' a Hashtable keyed by their Id. Initialize must run first, because every member reaches through
' moMenu. AddItem then links a child in two places: its MenuItem under this one's MenuItems, and
' the child wrapper in mcolItems. When a user clicks the native menu, Menu_Click turns that into
' the Click event with this item's parent Id and own Id. Each member with a Try passes any
' exception through the FilterNativeException filter and logs it with LogError, while the property
' setters have no handler and let exceptions reach the caller.
Option Explicit On
Option Strict On


Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports EldeLin

''' <summary>
''' ComClass takes the class, interface and event GUIDs in that order, so COM clients see the public
''' members and can sink the Click event.
''' </summary>
<ComClass("963E09BA-1E98-418E-BDA6-198BB8956005", "BB537DAA-DAF3-47BF-B518-5410E0FA36D5", "71BFA608-4B2F-4325-B620-CC2B53DEC7DD")> _
Public Class CMenuItem
Implements IDisposable
    
    ''' <summary>
    ''' sParentId is an empty string for an item never passed to AddItem, so a handler can tell a
    ''' root item from a child.
    ''' </summary>
    Public Event Click(ByVal sParentId As String, ByVal sId As String)
    
    ''' <summary>
    ''' Stays Nothing until Initialize runs and again after Dispose, and in those states every
    ''' getter and setter that touches it fails.
    ''' </summary>
    Private moMenu As MenuItem    
    Private msParentId As String
    Private msId As String
    ''' <summary>
    ''' Holds only the direct children; Hashtable keys must be unique and not Nothing, so Add throws
    ''' for a repeated or missing Id.
    ''' </summary>
    Private mcolItems As Hashtable = New Hashtable
    
    ''' <summary>
    ''' bBarBreak starts this item in a new menu column with a vertical separator, which is how
    ''' Windows Forms treats BarBreak. Calling this again replaces moMenu, and the old MenuItem
    ''' keeps its Click handler.
    ''' </summary>
    Public Sub Initialize(ByVal sText As String, ByVal sId As String, ByVal bBarBreak As Boolean)
        
        Dim sEH As String = String.Empty
        
        Try
            msParentId = ""
            msId = sId
            
            moMenu = New MenuItem
            moMenu.Text = sText
            moMenu.BarBreak = bBarBreak
            
            ' This handler is the only route from the native click to the COM-visible Click event,
            ' and Dispose detaches it again.
            AddHandler moMenu.Click, AddressOf Menu_Click
            
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEH)
            ' The catch runs only when FilterNativeException returns True, and whatever it leaves
            ' in sEH is appended to the logged stack trace.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEH, False)
        End Try
        
    End Sub
    
    ''' <summary>
    ''' Convenience overload that builds and initializes a child, then hands it to the Sub overload.
    ''' If the filter catches an exception, the function returns Nothing, so callers should check
    ''' the result.
    ''' </summary>
    Public Function AddItem(ByVal sText As String, ByVal sId As String, ByVal bBarBreak As Boolean) As CMenuItem
        
        Dim sEH As String = String.Empty
        
        Try
            Dim oItem As CMenuItem
            
            oItem = New CMenuItem
            oItem.Initialize(sText, sId, bBarBreak)
            oItem.ParentId = msId
            AddItem(oItem)

            AddItem = oItem
            
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEH)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEH, False)
        End Try
        
    End Function
    
    ''' <summary>
    ''' The child's MenuItem is attached to the native menu before the Hashtable insert. A duplicate
    ''' Id therefore fails only after the child already appears in the visible menu.
    ''' </summary>
    Public Sub AddItem(ByVal oItem As CMenuItem)
        
        Dim sEH As String = String.Empty
        
        Try
            ' Overwrites any parent Id the child had, so an item that is added to a second parent
            ' reports only the most recent one.
            oItem.ParentId = msId
            moMenu.MenuItems.Add(oItem.Menu)
            
            mcolItems.Add(oItem.Id, oItem)
            
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEH)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEH, False)
        End Try
        
    End Sub
    
    Public Property Text() As String
        Get
            Dim sEH As String = String.Empty
            
            Try
                Text = moMenu.Text
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEH)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEH, False)
            End Try
        End Get
        Set(ByVal sNew As String)
            moMenu.Text = sNew
        End Set
    End Property
    
    Public ReadOnly Property Id() As String
        Get
            Dim sEH As String = String.Empty
            
            Try
                Id = msId
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEH)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEH, False)
            End Try
        End Get
    End Property
    
    Public Property ParentId() As String
        Get
            Dim sEH As String = String.Empty
            
            Try
                ParentId = msParentId
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEH)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEH, False)
            End Try
        End Get
        Set(ByVal sNew As String)
            msParentId = sNew
        End Set
    End Property
    
    ''' <summary>
    ''' Hashtable returns Nothing for an unknown key and CType passes Nothing through, so a missing
    ''' Id yields Nothing instead of an error. Only direct children are searched, not grandchildren.
    ''' </summary>
    Public ReadOnly Property Item(ByVal sId As String) As CMenuItem
        Get
            Dim sEH As String = String.Empty
            
            Try
                Item = CType(mcolItems(sId), CMenuItem)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEH)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEH, False)
            End Try
        End Get
    End Property
    
    ''' <summary>
    ''' Counts direct children only; for example, a root with two children that each have three
    ''' items returns 2.
    ''' </summary>
    Public ReadOnly Property Count() As Integer
        Get
            Dim sEH As String = String.Empty
            
            Try
                Count = mcolItems.Count
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEH)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEH, False)
            End Try
        End Get
    End Property
    
    ''' <summary>
    ''' Returns the live Hashtable, not a copy, so changes made through it alter this item's
    ''' children without touching the native menu.
    ''' </summary>
    Friend ReadOnly Property Items() As Hashtable
        Get
            Items = mcolItems
        End Get
    End Property
    
    Public Property Visible() As Boolean
        Get
            Dim sEH As String = String.Empty
            
            Try
                Visible = moMenu.Visible
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEH)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEH, False)
            End Try
        End Get
        Set(ByVal bNew As Boolean)
            moMenu.Visible = bNew
        End Set
    End Property
    
    Public Property Enabled() As Boolean
        Get
            Dim sEH As String = String.Empty
            
            Try
                Enabled = moMenu.Enabled
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEH)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEH, False)
            End Try
        End Get
        Set(ByVal bNew As Boolean)
            moMenu.Enabled = bNew
        End Set
    End Property
    
    
    Public Property Checked() As Boolean
        Get
            Dim sEH As String = String.Empty
            
            Try
                Checked = moMenu.Checked
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEH)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEH, False)
            End Try
        End Get
        Set(ByVal bNew As Boolean)
            moMenu.Checked = bNew
        End Set
    End Property
    
    ''' <summary>
    ''' Takes a Windows Forms Shortcut value, and ShowShortcut controls whether its key text is
    ''' drawn beside the item.
    ''' </summary>
    Public Property Shortcut() As Shortcut
        Get
            Dim sEH As String = String.Empty
            
            Try
                Shortcut = moMenu.Shortcut
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEH)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEH, False)
            End Try
        End Get
        Set(ByVal vNew As Shortcut)
            moMenu.Shortcut = vNew
        End Set
    End Property
    
    Public Property ShowShortcut() As Boolean
        Get
            Dim sEH As String = String.Empty
            
            Try
                ShowShortcut = moMenu.ShowShortcut
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEH)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEH, False)
            End Try
        End Get
        Set(ByVal bNew As Boolean)
            moMenu.ShowShortcut = bNew
        End Set
    End Property
    
    ''''''''''''''''''''''''
    ' FRIEND PROPERTIES
    ''''''''''''''''''''''''
    Friend ReadOnly Property Menu() As MenuItem
        Get
            Menu = moMenu
        End Get
    End Property
    
    ''''''''''''''''''''''''
    ' CLASS EVENTS
    ''''''''''''''''''''''''
    Public Sub Dispose() Implements IDisposable.Dispose
        
        Dim sEH As String = String.Empty
        
        Try
            ' The Nothing check makes a second Dispose skip the menu part, and removing the
            ' handler before disposing stops any further Click events.
            If moMenu IsNot Nothing Then
                RemoveHandler moMenu.Click, AddressOf Menu_Click
                moMenu.Dispose()
                moMenu = Nothing
            End If
            
            ' Clear only drops this object's references to the children, and their own Dispose is
            ' not called here.
            mcolItems.Clear()
            
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEH)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEH, False)
        End Try
        
    End Sub
    
    ''''''''''''''''''''''''
    ' EVENT HANDLERS
    ''''''''''''''''''''''''
    Private Sub Menu_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        
        Dim sEH As String = String.Empty
        
        Try
            RaiseEvent Click(msParentId, msId)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEH)
            ' Unlike every other handler in the class, this one passes True as LogError's last
            ' argument.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEH, True)
        End Try
        
    End Sub
    
End Class
