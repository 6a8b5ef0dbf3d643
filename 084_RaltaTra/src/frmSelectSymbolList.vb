' Lets the user pick one or more symbol lists, grouped by folder, and hands the picks back through
' SelectedLists. Initialize walks the folders and builds two maps: mcolFolders maps each folder
' name to the keys of its lists, and mcolAllSymbolLists maps each key to its CSymbolList. The
' folder combo then drives PopulateLists, which turns those keys into ListView rows. OK or a
' double-click rebuilds the key from the hidden ID column and the row text, then looks the list up
' again. Initialize must run before the form is shown, because it creates the maps every other
' handler reads.
Imports EldeLin.modLocalize
Imports EldeLin.modOTError
Imports OSUtility
Imports OSUtility.modAppUtils
Imports System.ComponentModel
Imports System.Runtime.InteropServices

Partial Public Class frmSelectSymbolList
    Inherits EldeLin.frmBase

    ''' <summary>
    ''' Folder name to an ArrayList of keys in "ID;indent+ListName" form; the "All" entry is added
    ''' last and holds every key.
    ''' </summary>
    Private mcolFolders As SortedList
    ''' <summary>
    ''' Key to CSymbolList for every list shown in any folder; it is also the duplicate check, so
    ''' the first list registered under a key wins.
    ''' </summary>
    Private mcolAllSymbolLists As SortedList
    ''' <summary>
    ''' ListIDs already shown not to lead back to moCurrentList. It is recreated at the start of
    ''' every AddSymbolLists call, recursive ones included.
    ''' </summary>
    Private masClearedStartLists As ArrayList
    ''' <summary>
    ''' Keys of every added folder in the order the folders were added; a clone of it becomes the
    ''' "All" folder.
    ''' </summary>
    Private masAllNames As ArrayList
    Private msDefaultFolder As String
    ''' <summary>
    ''' The list whose start population is being edited; it is set only in the non-pair-trader
    ''' branch of AddSymbolLists.
    ''' </summary>
    Private moCurrentList As CSymbolList
    Private moSelectedLists() As CSymbolList

    ''' <summary>
    ''' Nothing until OK or a double-click fills it; a slot stays Nothing when its row's key is not
    ''' found in mcolAllSymbolLists.
    ''' </summary>
    Public ReadOnly Property SelectedLists() As CSymbolList()
        Get
            Dim sProcName As String = String.Empty
            Try
                Return moSelectedLists
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Uses start-list filtering, unless a folder is itself a pair trader folder (see AddFolder).
    ''' </summary>
    Public Sub Initialize(ByVal colFolders As CSymbolListFolderCollection, ByVal oCurrentList As CSymbolList)
        Dim sProcName As String = String.Empty
        Try
            Call Initialize(colFolders, oCurrentList, False)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Sub

    ''' <summary>
    ''' In non-pair-trader mode oCurrentList must not be Nothing, because IsValidStartList reads its
    ''' StartLists.
    ''' </summary>
    Public Sub Initialize(ByVal colFolders As CSymbolListFolderCollection, ByVal oCurrentList As CSymbolList, ByVal bShowInPairTrader As Boolean)
        Dim sProcName As String = String.Empty
        Dim oIni As CIni
        Dim oFolder As CSymbolListFolder
        Dim oIndustryGroupsFolder As CSymbolListFolder
        Dim oZacksIndustryGroupsFolder As CSymbolListFolder
        Try
            ' The INI file keeps this form's size, position and last folder under a section named
            ' after the form.
            oIni = New CIni(UserAppPath & "\CysaTro.otd", "INI")

            oIndustryGroupsFolder = Nothing
            oZacksIndustryGroupsFolder = Nothing

            ' A Width of -1 means nothing was saved yet, so the form is centred instead of
            ' restored.
            If oIni.LoadData(Me.Name, "Width", -1) = -1 Then
                Me.StartPosition = FormStartPosition.CenterScreen
            Else
                Call oIni.RestoreFormPosition(Me, Me.Name, Me.Location, Me.Size)
            End If

            mcolFolders = New SortedList
            mcolAllSymbolLists = New SortedList
            masAllNames = New ArrayList

            ' "All" is first in the combo but is added to mcolFolders last, once masAllNames holds
            ' every folder's keys.
            cboFolders.Items.Add("All")
            For Each oFolder In colFolders
                ' Only OmniScan or static folders with a numeric, non-negative FolderID are used;
                ' other folders are skipped entirely.
                If oFolder.IsOmniScanFolder OrElse oFolder.IsStaticFolder Then
                    'Only populate those lists below that are not nested in a folder
                    If IsNumeric(oFolder.FolderID) AndAlso CInt(oFolder.FolderID) >= 0 Then
                        'No nested lists for industry groups
                        If String.Compare(oFolder.FolderName, "Industry Groups") = 0 Then
                            ' The two industry group folders are held back and added after the
                            ' loop. For example, folders A, Industry Groups, B give the combo
                            ' order All, A, B, Industry Groups.
                            oIndustryGroupsFolder = oFolder
                        ElseIf String.Compare(oFolder.FolderName, "ZACKS Industry Groups") = 0 Then
                            oZacksIndustryGroupsFolder = oFolder
                        Else
                            Call AddFolder(oFolder, oCurrentList, bShowInPairTrader)
                        End If
                    End If
                End If
            Next

            If Not oIndustryGroupsFolder Is Nothing Then
                Call AddFolder(oIndustryGroupsFolder, oCurrentList, bShowInPairTrader)
            End If

            If Not oZacksIndustryGroupsFolder Is Nothing Then
                Call AddFolder(oZacksIndustryGroupsFolder, oCurrentList, bShowInPairTrader)
            End If


            'Set all
            'All must be last
            mcolFolders.Add("All", masAllNames.Clone)

            'Set the default folder
            Call SelectFolder(oIni.LoadData(Me.Name, "DefaultFolder", "Indexes"))

            oIndustryGroupsFolder = Nothing
            oFolder = Nothing
            Call oIni.Dispose()
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Sub

    ''' <summary>
    ''' Builds one folder's key list and registers it only when at least one list was added, so
    ''' empty folders never reach the combo. A pair trader folder forces the unfiltered branch even
    ''' when bShowInPairTrader is False.
    ''' </summary>
    Private Sub AddFolder(ByVal oFolder As CSymbolListFolder, ByVal oCurrentList As CSymbolList, ByVal bShowInPairTrader As Boolean)
        Dim arFolderNames As New ArrayList

        ' Sorting compares whole keys, so the ID prefix comes first. For example, "12;Tech" sorts
        ' before "7;Alpha" because '1' precedes '7'.
        If AddSymbolLists(oFolder.Lists, oCurrentList, arFolderNames, String.Empty, bShowInPairTrader OrElse oFolder.IsPairTraderFolder) Then
            If String.Compare(oFolder.FolderName, "Industry Groups") <> 0 AndAlso String.Compare(oFolder.FolderName, "ZACKS Industry Groups") <> 0 Then
                'don't sort industry groups
                Call arFolderNames.Sort()
            End If
            Call masAllNames.AddRange(arFolderNames)
            ' The folder's entry is a clone, so it and masAllNames each own a separate ArrayList.
            Call mcolFolders.Add(oFolder.FolderName, arFolderNames.Clone)
            Call cboFolders.Items.Add(oFolder.FolderName)
        End If

        arFolderNames = Nothing
    End Sub

    ''' <summary>
    ''' Recursively adds a collection and its children to colSymbolLists, adding "----" to the
    ''' display name for each nesting level. The return value covers only this level's lists,
    ''' although children land in the same ArrayList. A duplicate key shows a message and is skipped
    ''' together with its children.
    ''' </summary>
    Private Function AddSymbolLists(ByVal colLists As CSymbolListCollection, ByVal oCurrentList As CSymbolList, ByRef colSymbolLists As ArrayList, ByVal sIndent As String, ByVal bForPairTrader As Boolean) As Boolean
        Dim oList As CSymbolList
        Dim sKey As String
        Dim bAnyAdded As Boolean = False
        Dim oFolder As CSymbolListFolder

        ' This reset also happens on each recursive call, so cleared IDs from a parent level are
        ' forgotten.
        masClearedStartLists = New ArrayList

        If bForPairTrader Then
            'All lists
            For Each oList In colLists
                'Add it 
                sKey = oList.FolderID & ";" & sIndent & oList.ListName
                If mcolAllSymbolLists.Contains(sKey) Then
                    ' Finds the folder of the list that already owns the key, so the message can
                    ' name the folder whose list stays available.
                    oFolder = goSymbolListManager.FindFolderByID(Nothing, CType(mcolAllSymbolLists(sKey), CSymbolList).FolderID)
                    If Not oFolder Is Nothing Then
                        Call NSMsgBox(String.Format("Multiple OmniScan lists named '{1}'{0}were found.  List names must be unique.{0}{0}Only the list in Folder '{2}' will be available.", vbNewLine, oList.ListName, oFolder.FolderName), MsgBoxStyle.Exclamation, "OmniScan")
                    Else
                        Call NSMsgBox(String.Format("Multiple OmniScan lists named '{1}'{0}were found.  List names must be unique.", vbNewLine, oList.ListName), MsgBoxStyle.Exclamation, "OmniScan")
                    End If
                Else
                    Call colSymbolLists.Add(sKey)
                    Call mcolAllSymbolLists.Add(sKey, oList)
                    'If it has children, call again
                    If oList.HasChildren Then
                        Call AddSymbolLists(oList.Lists, oCurrentList, colSymbolLists, sIndent & "----", bForPairTrader)
                    End If
                    bAnyAdded = True
                End If
            Next

            'Return whether anything was added to the folder
            AddSymbolLists = bAnyAdded

        Else
            'OmniScan lists
            moCurrentList = oCurrentList

            'Make sure that the current list is a valid start list for it
            For Each oList In colLists
                ' Filtered mode: a list that fails the start-list rules is hidden along with its
                ' whole subtree, because recursion only happens for lists that were added.
                If IsValidStartList(oList) Then
                    'Add it 
                    sKey = oList.DescriptiveID & ";" & sIndent & oList.ListName
                    If mcolAllSymbolLists.Contains(sKey) Then
                        oFolder = goSymbolListManager.FindFolderByID(Nothing, CType(mcolAllSymbolLists(sKey), CSymbolList).FolderID)
                        If Not oFolder Is Nothing Then
                            Call NSMsgBox(String.Format("Multiple OmniScan lists named '{1}'{0}were found.  List names must be unique.{0}{0}Only the list in Folder '{2}' will be available.", vbNewLine, oList.ListName, oFolder.FolderName), MsgBoxStyle.Exclamation, "OmniScan")
                        Else
                            Call NSMsgBox(String.Format("Multiple OmniScan lists named '{1}'{0}were found.  List names must be unique.", vbNewLine, oList.ListName), MsgBoxStyle.Exclamation, "OmniScan")
                        End If
                    Else
                        Call colSymbolLists.Add(sKey)
                        Call mcolAllSymbolLists.Add(sKey, oList)
                        'If it has children, call again
                        If oList.HasChildren Then
                            Call AddSymbolLists(oList.Lists, oCurrentList, colSymbolLists, sIndent & "----", bForPairTrader)
                        End If
                        bAnyAdded = True
                    End If
                End If
            Next

            'Return whether anything was added to the folder
            AddSymbolLists = bAnyAdded

        End If

    End Function

    ''' <summary>
    ''' Checks run in order: the current list itself, BasedOn values "A" or "S", lists already in
    ''' the current start population, and last the recursive circularity walk.
    ''' </summary>
    Private Function IsValidStartList(ByVal oSymbolList As CSymbolList) As Boolean
        If True = (oSymbolList Is moCurrentList) Then
            'Dont add current list to the start collection of itself
            Return False

        ElseIf True = (oSymbolList.BasedOn = "A") Then
            'If it's a list from a scan, remove it from the list
            Return False

        ElseIf True = (oSymbolList.BasedOn = "S") Then
            'If it's a list from a scan, remove it from the list
            Return False

        ElseIf True = moCurrentList.StartLists.Contains(oSymbolList) Then
            'If list is already in the starting collection, don't add it to the available collection
            Return False

        ElseIf True = IsCircularReference(oSymbolList) Then
            'Check the starting collection of the current list against the starting collection of the selected list 
            'to avoid circular reference error.
            Return False

        End If

        Return True
    End Function

    ''' <summary>
    ''' Depth-first walk through StartLists that returns True if moCurrentList can be reached.
    ''' Example: the current list C, a candidate X whose StartLists hold Y, and Y whose StartLists
    ''' hold C. The walk goes X→Y→C and returns True, so X is excluded, since adding X to C would
    ''' make C depend on itself.
    ''' </summary>
    Private Function IsCircularReference(ByVal oSymbolList As CSymbolList) As Boolean
        Dim oSL As CSymbolList

        If oSymbolList Is moCurrentList Then
            Return True
        Else
            ' Lists proven clear are remembered by ListID, so shared branches are only walked once
            ' during the current call.
            If Not masClearedStartLists.Contains(oSymbolList.ListID) Then
                For Each oSL In oSymbolList.StartLists
                    If IsCircularReference(oSL) Then
                        Return True
                    End If
                Next

                'It was not found in the children lists
                'Mark it as cleared
                Call masClearedStartLists.Add(oSymbolList.ListID)
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' An unknown name, such as a saved folder that no longer has any lists, falls back to "All".
    ''' </summary>
    Private Sub SelectFolder(ByVal sFolderName As String)
        If mcolFolders.ContainsKey(sFolderName) Then
            Me.cboFolders.Text = sFolderName
        Else
            Me.cboFolders.Text = "All"
        End If
    End Sub

    ''' <summary>
    ''' Splits each key at the first ';': the part before it goes to the hidden third column, and
    ''' the rest (indent plus name) becomes the row text. The cmdOK and double-click handlers join
    ''' these two parts back together to find the key again.
    ''' </summary>
    Private Sub PopulateLists(ByVal sFolderName As String)
        'Empty the listview
        Call Me.lvSymbolLists.Items.Clear()

        Dim sView As String
        Dim oSymbolList As CSymbolList
        Dim sKey As String
        Dim sID As String

        ' An unknown folder name leaves the view empty.
        If mcolFolders.ContainsKey(sFolderName) Then
            For Each sKey In CType(mcolFolders(sFolderName), ArrayList)
                sID = sKey.Substring(0, sKey.IndexOf(";"c))
                sView = sKey.Substring(sKey.IndexOf(";"c) + 1)
                If mcolAllSymbolLists.ContainsKey(sKey) Then
                    oSymbolList = mcolAllSymbolLists(sKey)
                    Dim lvItem As ListViewItem = Me.lvSymbolLists.Items.Add(sView)
                    Call lvItem.SubItems.Add(oSymbolList.CountText)
                    Call lvItem.SubItems.Add(sID)
                End If
            Next

        End If
    End Sub

    ''' <summary>
    ''' The array is sized to the selection count, so no selection gives an empty array. The index
    ''' advances even when a lookup fails, which keeps each slot aligned with its selected row.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim sProcName As String = String.Empty
        Dim I As Integer
        Dim iIndex As Integer
        Dim sKey As String
        Try
            ReDim moSelectedLists(Me.lvSymbolLists.SelectedIndices.Count - 1)
            iIndex = 0
            For Each I In Me.lvSymbolLists.SelectedIndices
                sKey = Me.lvSymbolLists.Items.Item(I).SubItems(2).Text & ";" & Me.lvSymbolLists.Items.Item(I).Text
                If mcolAllSymbolLists.ContainsKey(sKey) Then
                    moSelectedLists(iIndex) = mcolAllSymbolLists.Item(sKey)
                End If
                iIndex += 1
            Next
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            ' Hide rather than Close keeps the form and SelectedLists available to the caller.
            Me.Hide()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, True)
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Dim sProcName As String = String.Empty

        Try
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Hide()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, True)
        End Try
    End Sub

    Private Sub lvSymbolLists_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvSymbolLists.DoubleClick
        Dim sProcName As String = String.Empty
        Try
            ' A double-click always returns exactly one slot, replacing any earlier result.
            ReDim moSelectedLists(0)
            If Me.lvSymbolLists.SelectedItems.Item(0) Is Nothing Then Exit Sub
            Dim sKey As String = Me.lvSymbolLists.SelectedItems.Item(0).SubItems(2).Text & ";" & Me.lvSymbolLists.SelectedItems.Item(0).Text
            If mcolAllSymbolLists.ContainsKey(sKey) Then
                moSelectedLists(0) = mcolAllSymbolLists.Item(sKey)
            End If
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Hide()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, True)
        End Try
    End Sub

    Private Sub cboFolders_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboFolders.SelectedIndexChanged
        Dim sProcName As String = String.Empty

        Try
            ' The combo text doubles as the key into mcolFolders.
            Call PopulateLists(Me.cboFolders.Text)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, True)
        End Try
    End Sub

    ''' <summary>
    ''' Saves the folder and position that Initialize reads back the next time the form opens.
    ''' </summary>
    Private Sub frmSelectSymbolList_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Dim sProcName As String = String.Empty

        Try
            Dim oIni As CIni = New CIni(UserAppPath & "\CysaTro.otd", "INI")
            Call oIni.SaveData(Me.Name, "DefaultFolder", Me.cboFolders.Text)
            Call oIni.SaveFormPosition(Me, Me.Name)
            Call oIni.Dispose()
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, True)
        End Try
    End Sub

    ''' <summary>
    ''' Every caption and tooltip passes through TL.
    ''' </summary>
    Protected Overrides Sub TranslateForm()
        Me.Text = TL("Add to Starting Population")
        Me.lblFolders.Text = TL("Folders:")
        Me.cmdOK.Text = TL("&OK")
        Me.cmdCancel.Text = TL("&Cancel")

        Me.ToolTip1.SetToolTip(Me.cmdOK, TL("Insert the selected OmniScan Lists and close the form."))
        Me.ToolTip1.SetToolTip(Me.cmdCancel, TL("Cancel the form."))
        Me.ToolTip1.SetToolTip(Me.cboFolders, TL("Select a Folder to view its Lists."))
        Me.ToolTip1.SetToolTip(Me.lvSymbolLists, TL("Select one or more Lists to add to the Starting Population."))
    End Sub

    ''' <summary>
    ''' Column 2 holds the ID needed to rebuild keys, so it is kept at zero width rather than
    ''' removed; the name column gets whatever width the count column and a 20-pixel margin leave.
    ''' </summary>
    Private Sub frmSelectSymbolList_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Dim sProcName As String = String.Empty

        Try
            Me.lvSymbolLists.Columns(2).Width = 0
            Me.lvSymbolLists.Columns(1).Width = 60
            Me.lvSymbolLists.Columns(0).Width = Me.lvSymbolLists.Width - 60 - 20
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, True)
        End Try
    End Sub

End Class
