''' <summary>
''' Models one folder of symbol lists that is exposed to COM with fixed class, interface and event
''' GUIDs, and that holds a name, an ID, three permission flags and a CSymbolListCollection created
''' on first use. The folder's kind comes from its ID or name: the IDs "0", "OMNIVEST_ID" and
''' "MYGROUPS" and the name "PairTrader" mark special folders, any other folder counts as an
''' OmniScan folder, and a negative numeric ID marks a user folder. Analysis and timeframe queries
''' are answered by asking each contained CSymbolList, and CopyTo builds copies list by list. Almost
''' every member wraps its work in the same filtered handler, which logs native exception details
''' through EldeLin.modOTError. CompareTo reports only equal (0) or not equal (-1), and it resolves
''' string arguments to folders through goSymbolListManager.
''' </summary>
<ComClass("7BDB6AF1-02D9-4A9E-A2BC-10539270C10E", "D28E93A3-334F-40A9-A614-A4A3ED231153", "8CBE2EFD-134D-4AF3-8958-D5AF86D5AE1C")> _
Public Class CSymbolListFolder
    Implements System.IComparable

    Private msFolderName As String
    ''' <summary>
    ''' The kind properties test this ID against the exact, case-sensitive values "0", "OMNIVEST_ID"
    ''' and "MYGROUPS", and IsUserFolder reads it as an integer.
    ''' </summary>
    Private msFolderID As String
    ''' <summary>
    ''' The three permission flags are only stored, returned and copied by this class. Nothing here
    ''' checks them before a list is added or deleted.
    ''' </summary>
    Private mbIsEditable As Boolean
    Private mbIsDeletable As Boolean
    Private mbIsViewable As Boolean
    ''' <summary>
    ''' Starts as Nothing and is created by the Lists getter. CopyTo reads this field directly, so
    ''' copying a folder whose lists were never touched does not create an empty collection.
    ''' </summary>
    Private moSymbolLists As CSymbolListCollection

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Stores the name without calling IsValidFolderName, so an empty name can be set here even
    ''' though the FolderName setter would reject it.
    ''' </summary>
    Public Sub New(ByVal sFolderName As String)
        msFolderName = sFolderName
    End Sub

    Public Property FolderName() As String
        Get
            Dim sError As String = String.Empty
            Try
                FolderName = msFolderName

            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
                ' The handler runs only when FilterNativeException returns True. That call
                ' receives the native exception pointers and fills sError, which is added to the
                ' logged stack trace. If the handler catches, the getter returns Nothing because
                ' FolderName was never assigned.
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
            End Try
        End Get
        Set(ByVal Value As String)
            ' An empty value is dropped silently and the old name is kept. A Nothing value reaches
            ' sNewValue.Length inside IsValidFolderName.
            If IsValidFolderName(Value) Then msFolderName = Value
        End Set
    End Property
    Public Property FolderID() As String
        Get
            Dim sError As String = String.Empty
            Try

                FolderID = msFolderID

            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
            End Try
        End Get
        Set(ByVal Value As String)
            msFolderID = Value
        End Set
    End Property
    Public ReadOnly Property Lists() As CSymbolListCollection
        Get
            Dim sError As String = String.Empty
            Try
                ' Lazy creation means every caller of Lists shares one instance. It also means
                ' that queries such as IsAnalyzed create the collection as a side effect.
                If moSymbolLists Is Nothing Then moSymbolLists = New CSymbolListCollection
                Lists = moSymbolLists
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
            End Try
        End Get
    End Property
    Public Property IsEditable() As Boolean
        Get

            Dim sError As String = String.Empty
            Try
                IsEditable = mbIsEditable

            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbIsEditable = Value
        End Set
    End Property
    Public Property IsDeletable() As Boolean
        Get
            Dim sError As String = String.Empty
            Try
                IsDeletable = mbIsDeletable

            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbIsDeletable = Value
        End Set
    End Property
    Public ReadOnly Property IsAnalyzed() As Boolean
        Get
            Dim sError As String = String.Empty
            Dim oSymbolList As CSymbolList
            Try

                For Each oSymbolList In Lists
                    ' Or evaluates both operands, so IsAnyChildAnalyzed is called even when the
                    ' list itself is already analyzed. The first list that matches ends the getter
                    ' with True.
                    If oSymbolList.IsAnalyzed Or oSymbolList.IsAnyChildAnalyzed Then
                        IsAnalyzed = True
                        Exit Property
                    End If
                Next
                ' This line is reached for an empty collection as well as when no list matches, so
                ' a folder without lists is never analyzed.
                IsAnalyzed = False

            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
            End Try
        End Get
    End Property
    Public Property IsViewable() As Boolean
        Get
            Dim sError As String = String.Empty
            Try
                IsViewable = mbIsViewable

            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbIsViewable = Value
        End Set
    End Property
    Public ReadOnly Property IsStaticFolder() As Boolean
        Get
            Dim sError As String = String.Empty
            Try
                ' String.Compare treats Nothing as less than any string, so a folder whose ID was
                ' never set gives False here rather than an error.
                IsStaticFolder = String.Compare(FolderID, "0") = 0

            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
            End Try
        End Get
    End Property
    Public ReadOnly Property IsOmniVestFolder() As Boolean
        Get
            Dim sError As String = String.Empty
            Try
                IsOmniVestFolder = String.Compare(FolderID, "OMNIVEST_ID") = 0

            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
            End Try
        End Get
    End Property
    Public ReadOnly Property IsCustomGroupFolder() As Boolean
        Get
            Dim sError As String = String.Empty
            Try
                IsCustomGroupFolder = String.Compare(FolderID, "MYGROUPS") = 0

            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
            End Try
        End Get
    End Property
    Public ReadOnly Property IsOmniScanFolder() As Boolean
        Get
            Dim sError As String = String.Empty
            Try
                ' Combines the other kind checks by exclusion. For example, ID "17" with name
                ' "Scans" gives True, ID "MYGROUPS" gives False, and any folder named "PairTrader"
                ' gives False whatever its ID.
                IsOmniScanFolder = (Not IsStaticFolder AndAlso Not IsCustomGroupFolder AndAlso Not IsPairTraderFolder AndAlso Not IsOmniVestFolder)

            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
            End Try
        End Get
    End Property
    Public ReadOnly Property IsPairTraderFolder() As Boolean
        Get
            Dim sError As String = String.Empty
            Try
                ' This check uses the name, not the ID, and it is case-sensitive, so "pairtrader"
                ' does not match.
                IsPairTraderFolder = String.Compare(FolderName, "PairTrader") = 0

            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
            End Try
        End Get
    End Property
    Public ReadOnly Property IsUserFolder() As Boolean
        Get
            Dim sError As String = String.Empty
            Try
                ' Convert.ToInt32 parses the ID as text. For example, "-4" gives True, "0" and
                ' "12" give False, and non-numeric IDs such as "MYGROUPS" make Convert.ToInt32
                ' throw.
                IsUserFolder = (Convert.ToInt32(FolderID) < 0)

            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
            End Try
        End Get
    End Property
    Public ReadOnly Property IsAlwaysAnalyzed() As Boolean
        Get
            Dim sError As String = String.Empty
            Dim oSymbolList As CSymbolList
            Try
                ' Unlike a plain all-lists test, an empty folder is reported as not always
                ' analyzed.
                If Lists.Count = 0 Then
                    IsAlwaysAnalyzed = False
                    Exit Property
                End If

                For Each oSymbolList In Lists
                    ' A list based on "U" disqualifies the folder before its own IsAlwaysAnalyzed
                    ' is asked. For example, with lists A (always analyzed) and B (BasedOn "U"),
                    ' the result is False.
                    If oSymbolList.BasedOn = "U" Then
                        IsAlwaysAnalyzed = False
                        Exit Property
                    ElseIf Not oSymbolList.IsAlwaysAnalyzed Then
                        IsAlwaysAnalyzed = False
                        Exit Property
                    End If
                Next

                ' Reached only when the collection is non-empty and every list passed both checks.
                IsAlwaysAnalyzed = True

            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
            End Try
        End Get
    End Property
    Public Overloads Function AddList(ByVal sListName As String) As Boolean
        Dim sError As String = String.Empty
        Try
            ' The new list takes the folder's FolderID at call time, so the ID should be set
            ' before lists are added by name. The result is True when the collection returns a
            ' non-Nothing list.
            AddList = Not Lists.AddList(New CSymbolList(sListName, FolderID)) Is Nothing
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
        End Try
    End Function
    Public Overloads Function AddList(ByVal oSymbolList As CSymbolList) As CSymbolList
        Dim sError As String = String.Empty
        Try
            ' The collection's return value is ignored. The caller gets back the argument it
            ' passed in, whatever the collection did with it.
            Lists.AddList(oSymbolList)
            AddList = oSymbolList

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
        End Try
    End Function
    Public Overloads Function DeleteList(ByVal sListID As String) As Boolean
        Dim sError As String = String.Empty
        Try
            ' Goes through Lists, which creates the collection if it does not exist yet.
            DeleteList = Lists.Remove(sListID)

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
        End Try
    End Function
    Public Overloads Function DeleteList(ByVal oSymbolList As CSymbolList) As Boolean
        Dim sError As String = String.Empty
        Try
            ' Removes by object, whereas the other overload removes by list ID. Both return the
            ' collection's own success flag.
            DeleteList = Lists.Remove(oSymbolList)

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
        End Try
    End Function
    Public Function IsValidFolderName(ByVal sNewValue As String) As Boolean
        Dim sError As String = String.Empty
        Try
            ' Only the empty string is rejected. Whitespace-only names pass, because Length counts
            ' spaces.
            IsValidFolderName = (sNewValue.Length > 0)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
        End Try
    End Function
    Public Sub CopyTo(ByVal oFolder As CSymbolListFolder, ByVal bAnalyzedOnly As Boolean)
        Dim sError As String = String.Empty
        Dim oSymbolList As CSymbolList
        Dim oNewSymbolList As CSymbolList

        Try
            ' Private fields are written directly, which is allowed within the same class. This
            ' skips the FolderName setter's validation, so even an empty name is copied as it is.
            oFolder.msFolderName = msFolderName
            oFolder.msFolderID = msFolderID
            oFolder.mbIsEditable = mbIsEditable
            oFolder.mbIsDeletable = mbIsDeletable
            oFolder.mbIsViewable = mbIsViewable

            ' The target's existing lists are not cleared here, so copied lists are added to
            ' whatever oFolder already holds.
            If Not moSymbolLists Is Nothing Then
                For Each oSymbolList In moSymbolLists
                    ' With bAnalyzedOnly False every list is copied. With True, a list is copied
                    ' only if it or one of its children is analyzed, and the same flag is passed
                    ' down to the list-level CopyTo.
                    If Not bAnalyzedOnly OrElse oSymbolList.IsAnalyzed OrElse oSymbolList.IsAnyChildAnalyzed Then
                        ' The copy takes its name and FolderID from the source list, not from the
                        ' target folder. That matters when oFolder's ID differs.
                        oNewSymbolList = New CSymbolList(oSymbolList.ListName, oSymbolList.FolderID)
                        oSymbolList.CopyTo(oNewSymbolList, bAnalyzedOnly)
                        oFolder.AddList(oNewSymbolList)
                    End If
                Next
            End If

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
        End Try
    End Sub
    Public Function ContainsTimeframe(ByVal nTimeframeFilter As enuTimeframeFilter, ByVal oTimeframe As OSUtility.CPeriod, ByVal bOnlyThisTimeframe As Boolean) As Boolean
        Dim sError As String = String.Empty
        Dim bValid As Boolean = False
        Dim oSymbolList As CSymbolList

        Try
            ' The enuAll filter returns True at once, even for a folder with no lists, and never
            ' looks at the lists.
            If nTimeframeFilter = enuTimeframeFilter.enuAll Then
                ContainsTimeframe = True
                Exit Function
            End If

            ' Goes through Lists, which creates the collection if needed. The loop does not
            ' stop at the first match: the result is True if any list matches, and False for an
            ' empty collection.
            For Each oSymbolList In Lists
                If oSymbolList.ContainsTimeframe(nTimeframeFilter, oTimeframe, bOnlyThisTimeframe) Then bValid = True
            Next

            ContainsTimeframe = bValid

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
        End Try
    End Function
    Private Function CreateSymbolListFromID(ByVal sListID As String) As Boolean
        Return True
    End Function
    Private Function GetUniqueFolderID() As String
        Return ""
    End Function
    Public Overloads Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
        Dim sError As String = String.Empty
        Dim oFolder As CSymbolListFolder

        Try
            ' A folder argument is compared directly. A string is treated as an ID or a name, and
            ' any other type, including Nothing, gives -1.
            If TypeOf obj Is CSymbolListFolder Then
                oFolder = DirectCast(obj, CSymbolListFolder)
            Else
                If Not TypeOf obj Is String Then
                    CompareTo = -1
                    Exit Function
                End If
                ' The string is looked up as an ID first. A name lookup follows only if no folder
                ' has that ID, so an ID match wins when a string could match both.
                oFolder = goSymbolListManager.FindFolderByID(Nothing, DirectCast(obj, String))
                If oFolder Is Nothing Then oFolder = goSymbolListManager.FindFolderByName(Nothing, DirectCast(obj, String))
                If oFolder Is Nothing Then
                    CompareTo = -1
                    Exit Function
                End If
            End If

            ' oFolder is typed CSymbolListFolder, so this call binds to the typed overload and
            ' does not recurse into this method.
            CompareTo = Me.CompareTo(oFolder)

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
        End Try
    End Function
    Public Overloads Function CompareTo(ByVal oFolder As CSymbolListFolder) As Integer
        Dim sError As String = String.Empty
        Try
            ' Both the ID and the name must match exactly and case-sensitively. For example, ID
            ' "5" with name "Tech" against ID "5" with name "tech" gives -1.
            If String.Compare(oFolder.FolderID, FolderID) = 0 AndAlso String.Compare(oFolder.FolderName, FolderName) = 0 Then
                CompareTo = 0
            Else
                ' Any mismatch gives -1, never a positive value. The result shows only equality,
                ' not a sort order.
                CompareTo = -1
            End If

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
        End Try
    End Function
End Class
