' Manages the lifecycle of the lists editor control: first setup, teardown, reloading the tree
' view, a cross-process edit lock, and saving its layout to an INI file. Initialize wires handlers
' and sets mbIsInitialized; Terminate, Reload and the other refresh methods check that flag before
' touching tree nodes or handlers. EnterEditMode and ExitEditMode share one named mutex held in
' moOmniScanUILock. SetPosition reads column and panel sizes once, and Dispose() writes the same
' keys back. Nearly every getter and method runs inside a Try whose filter passes native exception
' details to modOTError.LogError, so most failures are logged instead of reaching the caller.
Option Strict On
Option Explicit On
Imports System.Runtime.InteropServices
Imports EldeLin
Imports OSUtility
Imports OSEditor
Imports OSIndicators
Imports OSVendorUtils

Partial Public Class ctlLanraFen
    Inherits ctlVB6UserControlBase

    ''' <summary>
    ''' Raised by ReleaseDatabase so subscribers can let go of database objects;
    ''' ReOpenDatabaseObjects is its partner, raised by ReOpenDatabase.
    ''' </summary>
    Public Event ReleaseDatabaseObjects As ReleaseDatabaseObjectsEventHandler
    Public Event ReOpenDatabaseObjects As ReOpenDatabaseObjectsEventHandler

    ' Always remember the current selection so that we can properly update the listview anytime.
    'Flag to indicate that we have initialized the form.  Must check this flag before performing functions that require
    'initialized objects.

    'Required by the Windows Form Designer
    Private WithEvents moTreeView As System.Windows.Forms.TreeView
    ''' <summary>
    ''' Declared WithEvents so its events reach this control once Initialize assigns the shared
    ''' instance from CCriteriaRuleLibrary.GetInstance.
    ''' </summary>
    Private WithEvents moCriteriaLibrary As CCriteriaRuleLibrary

    ''' <summary>
    ''' The base Dispose runs first, and only then are the node and tree references cleared, so
    ''' those fields stay set while the base class tears down.
    ''' </summary>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)

        ' Clean up references that are created when the ctlLanraFen is initialized.
        mnodCurrentFolderNode = Nothing
        mnodCurrentListNode = Nothing
        moTreeView = Nothing
        ' This clears the shared module-level reference to the control, so later uses of
        ' gctlLanraFen will find Nothing.
        gctlLanraFen = Nothing
    End Sub

    ''' <summary>
    ''' The setter records the requested value in mbVisible before applying it, and Initialize later
    ''' restores visibility from that field. If the getter fails, the error is logged and the
    ''' property returns False, the Boolean default.
    ''' </summary>
    Public Shadows Property Visible As Boolean
        Get
            Dim sNativeStack As String = String.Empty
            Try
                Visible = MyBase.Visible
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
        Set(value As Boolean)
            mbVisible = value
            MyBase.Visible = value
        End Set
    End Property

    ''' <summary>
    ''' The value is in seconds, while the up-down control counts minutes. Setting 150 gives 150 \
    ''' 60 = 2 minutes, and reading it back gives 120. Setting 30 gives 0, which Math.Max raises to
    ''' 1, so it reads back as 60.
    ''' </summary>
    Public Property MinListUpdateInterval As Integer
        Get
            Dim sNativeStack As String = String.Empty
            Try
                MinListUpdateInterval = CInt(upDownUpdateIntervalMinutes.Minimum * 60)
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
        Set(value As Integer)
            ' The flag is True only while Minimum changes. A NumericUpDown whose Value is below a
            ' new Minimum raises Value to match, which fires ValueChanged during this window.
            mbUISetFromCode = True
            upDownUpdateIntervalMinutes.Minimum = Math.Max(1, value \ 60)
            mbUISetFromCode = False
        End Set
    End Property

    ''' <summary>
    ''' An empty array hides the add-pattern-criteria button, and any non-empty array shows it.
    ''' </summary>
    Public Sub SetPatternsSettings(atPatterns() As CPatternSettings)
        Dim sNativeStack As String = String.Empty
        Try
            matPatterns = atPatterns
            cmdAddPatternCriteria.Visible = (matPatterns.Length <> 0)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    Public Property Timeframes As System.Collections.Generic.List(Of CPeriod)
        Get
            Dim sNativeStack As String = String.Empty
            Try
                ' Returns the same list object that was assigned, so the caller and this control
                ' share one list.
                Timeframes = moListTimeframes
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
        Set(value As System.Collections.Generic.List(Of CPeriod))
            moListTimeframes = value 'Save it so the user can add new symbols
        End Set
    End Property

    ''' <summary>
    ''' The order matters: an already initialized control is torn down first, so handlers are not
    ''' attached twice, and mbIsInitialized becomes True only after every handler is added. If a
    ''' step fails, the flag stays False and the guarded methods below do nothing.
    ''' </summary>
    Public Sub Initialize(nWndParent As IntPtr)
        Dim sNativeStack As String = String.Empty
        Try
            ' This bypasses the shadowed setter, so mbVisible keeps the requested visibility. The Finally
            ' below restores whatever mbVisible holds at that point.
            MyBase.Visible = False
            ' we want this next control to paint as quickly as possible, don't do it until the main UI is complete.
            ctlNSTreeview.Visible = False

            ' The inner Finally always pairs goMouse.Done with Busy, clears the loading flag and
            ' the status text, and shows the control again even when a step throws.
            Try
                goMouse.Busy()
                InitializeFundamentalFieldsMenu()

                AddEditorControl()

                goProcess.ProcessMajor = TL("Initializing OmniScan User Interface...")
                ' Terminate removes the handlers and may back up changed lists before the base
                ' class is initialized again.
                If IsInitialized Then Terminate()
                MyBase.Initialize(nWndParent)

                mbUserListsChanged = False
                ' LoadingTreeview stays True while the lists are built and is reset in the Finally
                ' below.
                ctlNSTreeview.LoadingTreeview = True
                InitializeSymbolLists()
                moTreeView = ctlNSTreeview.TreeView
                AddListMenuEventHandlers()
                AddFolderMenuEventHandlers()
                AddOtherEventHandlers()

                ' Starts the sort order at the first entry of the combo box.
                cmbSortOrder.SelectedIndex = 0

                mbIsInitialized = True

                ' round off any outstanding UI issles 
                moCriteriaLibrary = CCriteriaRuleLibrary.GetInstance()

            Finally
                ctlNSTreeview.LoadingTreeview = False
                goProcess.ProcessMajor = TL("")
                goMouse.Done()
                ctlNSTreeview.Visible = mbVisible
                ' Uses the shadowed setter, so mbVisible and the base visibility agree again after
                ' the hidden load.
                Visible = mbVisible
            End Try
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    'objects that open editor windows on external applications will call this function for concurrency control
    Public Function EnterEditMode() As Boolean
        Dim sNativeStack As String = String.Empty
        Try
            ' Drops any lock this instance already holds, so calling EnterEditMode twice does not
            ' leave two mutex handles open.
            ExitEditMode()

            ' The mutex is shared across processes by its name. WaitOne with a zero timeout tests
            ' ownership at once instead of blocking, and True is returned only while this instance
            ' owns it.
            moOmniScanUILock = New System.Threading.Mutex(False, "OmniScanUI")
            ' If the mutex is owned elsewhere, this handle is closed and cleared, so ExitEditMode
            ' later finds nothing to release.
            If Not moOmniScanUILock.WaitOne(0, False) Then
                'close the mutex to avoid a memory leak
                moOmniScanUILock.Close()
                moOmniScanUILock = Nothing

                MsgBox(TL("Another application is currently editing the OmniScan lists." & vbNewLine & _
                    "Please close the OmniScan editor in the other application and try again."), _
                    MsgBoxStyle.Exclamation, "OmniScan Already Opened")

                Return False
            End If

            Return True
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            ' When an exception is logged here, the function ends without a Return and gives
            ' False.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Function

    'Releasing the mutex must synchronize, we'll just hold the name parameter to the right value
    Public Sub ExitEditMode()
        Dim sNativeStack As String = String.Empty
        Try
            'If I open the control I can release it and re-lock it at my convenience
            'This may instead become locked by another application however
            'in which case the Mutex will not exist to be released, and further
            'attempts to re-lock will fail.

            If moOmniScanUILock Is Nothing Then Exit Sub

            ' ReleaseMutex requires the calling thread to own the mutex, so this must run on the
            ' thread whose EnterEditMode call succeeded.
            moOmniScanUILock.ReleaseMutex()
            moOmniScanUILock.Close()
            moOmniScanUILock = Nothing
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    'Calling applications must call these routines to release and
    'reopen database objects when compacting the database or restoring
    'backups
    Public Sub ReleaseDatabase()
        Dim sNativeStack As String = String.Empty
        Try
            ' Callers are expected to pair this with ReOpenDatabase after the database work
            ' finishes.
            RaiseEvent ReleaseDatabaseObjects()
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    Public Sub ReOpenDatabase()
        Dim sNativeStack As String = String.Empty
        Try
            RaiseEvent ReOpenDatabaseObjects()
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    Public Sub Terminate()
        Dim sNativeStack As String = String.Empty
        Try
            ' Runs before the initialized check, so a held edit lock is released even when the
            ' control was never initialized.
            ExitEditMode()  ' release any concurrency locks this application holds

            If IsInitialized = False Then Exit Sub

            RemoveListNodeEventHandlers()
            RemoveFolderMenuEventHandlers()
            RemoveOtherEventHandlers()

            ' The symbol lists are backed up only when mbUserListsChanged is set; Initialize
            ' clears that flag on each setup.
            If mbUserListsChanged Then
                goSymbolListManager.BackupOmniScan(False)
            End If

            ' Cleared last, so a failure partway through leaves the control marked as initialized.
            mbIsInitialized = False
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    Public Sub SetPosition(nLeft As Integer, nTop As Integer, nWidth As Integer, nHeight As Integer)
        Dim sNativeStack As String = String.Empty
        Try
            ' The layout file sits beside the application, and the control's Name is the section
            ' key, so two instances with different names keep separate sizes.
            Dim oIni As CIni = New CIni(AppPath() + "\CysaTro.otd", "INI")

            Call MyBase.SetPosition(nLeft, nTop, nWidth, nHeight)
            ' Saved sizes are read only on the first call, and later calls just reposition. Each
            ' current size is the default when its key is missing.
            If mbPositionInitialized = False Then
                pnlTreeViewControls.Width = oIni.LoadData(Name, "pnlTreeViewControlsWidth", pnlTreeViewControls.Width)
                grpStartLists.Height = oIni.LoadData(Name, "grpStartListsHeight", grpStartLists.Height)
                colListName.Width = oIni.LoadData(Name, "StartListNameColumnWidth", colListName.Width)
                colStartCount.Width = oIni.LoadData(Name, "StartListCountColumnWidth", colStartCount.Width)
                colRuleText.Width = oIni.LoadData(Name, "CriteriaRuleTextColumnWidth", colRuleText.Width)
                colSymbol.Width = oIni.LoadData(Name, "CriteriaSymbolColumnWidth", colSymbol.Width)
                colCount.Width = oIni.LoadData(Name, "CriteriaCountColumnWidth", colCount.Width)
                mbPositionInitialized = True
            End If
            ' The INI object is disposed only when no earlier step throws.
            oIni.Dispose()
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    ''' <summary>
    ''' Writes back the same seven keys that SetPosition reads, so a key renamed here must also be
    ''' renamed there. The edit lock is released before the base class disposes.
    ''' </summary>
    Public Overloads Sub Dispose()
        Dim sNativeStack As String = String.Empty
        Try
            Dim oIni As CIni = New CIni(AppPath() + "\CysaTro.otd", "INI")
            oIni.SaveData(Name, "pnlTreeViewControlsWidth", pnlTreeViewControls.Width)
            oIni.SaveData(Name, "grpStartListsHeight", grpStartLists.Height)
            oIni.SaveData(Name, "StartListNameColumnWidth", colListName.Width)
            oIni.SaveData(Name, "StartListCountColumnWidth", colStartCount.Width)
            oIni.SaveData(Name, "CriteriaRuleTextColumnWidth", colRuleText.Width)
            oIni.SaveData(Name, "CriteriaSymbolColumnWidth", colSymbol.Width)
            oIni.SaveData(Name, "CriteriaCountColumnWidth", colCount.Width)
            oIni.Dispose()

            ExitEditMode()
            MyBase.Dispose()
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    Public Sub SetFocus()
        Dim sNativeStack As String = String.Empty
        Try
            MyBase.SetFocus()
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    Public Sub Reload()
        Dim sNativeStack As String = String.Empty
        Try
            ' Nodes and handlers do not exist until Initialize succeeds, so an uninitialized
            ' control skips the rebuild.
            If Not IsInitialized Then Exit Sub

            ctlNSTreeview.LoadingTreeview = True
            ' The tree is hidden and flagged as loading while all nodes are rebuilt, and the
            ' Finally shows it again even if the rebuild throws.
            ctlNSTreeview.Hide()
            Try
                AddTreeViewNodes()
                ctlNSTreeview.RefreshSymbolCount(False)
            Finally
                ctlNSTreeview.LoadingTreeview = False
                ctlNSTreeview.Show()
            End Try

            ' Runs after the tree is rebuilt, so listeners see the new nodes.
            goFundamentalScans.RaiseFieldsUpdatedEvent()
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    Public Sub ReloadMySymbols()
        Dim sNativeStack As String = String.Empty
        Try
            If Not IsInitialized Then Exit Sub

            ctlNSTreeview.LoadingTreeview = True

            ' Build the tree nodes - list names within this folder.
            'Delete all the child nodes....
            Dim oFolderNode As CNSTreeNodeFolder = FindStaticFolderNode()
            oFolderNode.Nodes.Clear()
            AddListNodes(oFolderNode, oFolderNode.Folder.Lists)
            ctlNSTreeview.RefreshSymbolCount(False)
            ' Unlike Reload, this has no Finally, so LoadingTreeview is reset only on the success
            ' path.
            ctlNSTreeview.LoadingTreeview = False
            goFundamentalScans.RaiseFieldsUpdatedEvent()
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    Public Sub ReloadMyGroups()
        Dim sNativeStack As String = String.Empty
        Try
            ' The custom groups are reloaded and the analyzed flag is set even when the control is
            ' not initialized, so the list manager's data stays current for other users.
            goSymbolListManager.LoadCustomGroups(Nothing)
            goSymbolListManager.SetListsAnalyzedFlag()
            If IsInitialized = True Then
                ctlNSTreeview.LoadingTreeview = True
                ' The groups folder's nodes are rebuilt only when the tree exists, while the
                ' fields-updated event below is raised in either case.
                Dim oFolderNode As CNSTreeNodeFolder = FindGroupsFolderNode()
                oFolderNode.Nodes.Clear()
                AddListNodes(oFolderNode, oFolderNode.Folder.Lists)
                ctlNSTreeview.RefreshSymbolCount(False)
                ctlNSTreeview.LoadingTreeview = False
            End If
            goFundamentalScans.RaiseFieldsUpdatedEvent()
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    Public Sub RefreshSymbolCount()
        Dim sNativeStack As String = String.Empty
        Try
            ' Does nothing until Initialize has completed, because the tree's nodes are not built
            ' before then.
            If IsInitialized Then
                ctlNSTreeview.RefreshSymbolCount(False)
            End If
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub
End Class 'ctlLanrafen
