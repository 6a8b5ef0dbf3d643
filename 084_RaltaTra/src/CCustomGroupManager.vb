Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Windows.Forms
Imports EldeLin
Imports EldeLin.modOTError
Imports OSUtility


''' <summary>
''' ComClass exposes this class to COM clients under these three fixed GUIDs (class, interface and
''' events). Changing any of them breaks clients already registered against them.
''' </summary>
<ComClass("90D98A25-DA79-4E6B-801E-F9A8A514C224", "FEC40A35-DDD4-4FD5-9B10-A2684156A8AB", "9ACEF4B1-2E48-45DF-AA33-916D1CF3A095")> _
Public Class CCustomGroupManager

    Friend Const GROUP_EXTENSION As String = ".TXT"

    Friend msPath As String
    ''' <summary>
    ''' Shared fields hold one set of defaults for every manager instance, so setting them through
    ''' one instance changes them for all.
    ''' </summary>
    Friend Shared msDefCountry As String
    Friend Shared msDefExchange As String
    Friend Shared mnDefSymbolType As enuSymbolType

    Private mcolGroups As CCustomGroupCollection

    Private mbLoaded As Boolean


    ''' <summary>
    ''' If an exception passes the filter, the getter logs it and returns Nothing.
    ''' </summary>
    Public Property DefaultCountry() As String
        Get
            Dim sProcName As String = String.Empty

            Try
                DefaultCountry = msDefCountry
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
            End Try
        End Get
        Set(ByVal value As String)
            msDefCountry = value
        End Set
    End Property

    Public Property DefaultExchange() As String
        Get
            Dim sProcName As String = String.Empty

            Try
                DefaultExchange = msDefExchange
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
            End Try
        End Get
        Set(ByVal value As String)
            msDefExchange = value
        End Set
    End Property

    Public Property DefaultSymbolType() As enuSymbolType
        Get
            Dim sProcName As String = String.Empty

            Try
                DefaultSymbolType = mnDefSymbolType
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
            End Try
        End Get
        Set(ByVal value As enuSymbolType)
            mnDefSymbolType = value
        End Set
    End Property

    ''' <summary>
    ''' The first read loads every group file from msPath. Later reads return the same collection.
    ''' </summary>
    Public ReadOnly Property Groups() As CCustomGroupCollection
        Get
            Dim sProcName As String = String.Empty

            Try
                LoadOnDemand()
                Groups = mcolGroups
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
            End Try
        End Get
    End Property


    'PURPOSE: Initialize the class
    'PARAMETERS: sPath - Root path of the custom groups
    'RETURNS: N/A
    Public Sub Initialize(ByVal sPath As String)
        Dim sProcName As String = String.Empty

        Try

            mcolGroups = New CCustomGroupCollection

            msPath = sPath
            If Not Directory.Exists(sPath) Then
                Directory.CreateDirectory(sPath)
            End If


        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Sub


    'PURPOSE: Load all the groups
    'PARAMETERS: N/A
    'RETURNS: N/A
    Public Sub Load()
        Dim sProcName As String = String.Empty

        Try

            ' Clearing first lets Load be called repeatedly without adding duplicate groups.
            Unload()

            Dim oFolder As New DirectoryInfo(msPath)
            Dim ofiles() As FileInfo
            Dim oGroup As CCustomGroup
            Dim i As Integer

            If Not oFolder.Exists Then
                Exit Sub
            End If

            ofiles = oFolder.GetFiles("*" & CCustomGroupManager.GROUP_EXTENSION)

            For i = 0 To ofiles.Length - 1
                ' Windows matches "*.TXT" against any extension that starts with .TXT, such as
                ' ".TXTX". This case-insensitive compare keeps only exact .TXT files.
                If String.Compare(ofiles(i).Extension, CCustomGroupManager.GROUP_EXTENSION, True) = 0 Then
                    oGroup = New CCustomGroup

                    oGroup.Initialize(ofiles(i).FullName)
                    oGroup.Load()

                    mcolGroups.Add(oGroup)
                End If
            Next

            ' The flag is set only after every file has loaded. A missing folder or a caught
            ' failure leaves it False, so the next LoadOnDemand tries again.
            mbLoaded = True

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Sub


    'PURPOSE: Save all the groups
    'PARAMETERS: N/A
    'RETURNS: N/A
    Public Sub Save()
        Dim sProcName As String = String.Empty

        Try

            Dim oGroup As CCustomGroup
            Dim nSymbols As Integer

            LoadOnDemand()

            For Each oGroup In mcolGroups.Values
                oGroup.Save()
                nSymbols += oGroup.Count
            Next

            WriteSymbolsCount(nSymbols)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Sub


    'PURPOSE: Unload all the groups
    'PARAMETERS: N/A
    'RETURNS: N/A
    Public Sub Unload()
        Dim sProcName As String = String.Empty

        Try

            mcolGroups.Clear()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Sub


    'PURPOSE: Refresh all the groups
    'PARAMETERS: N/A
    'RETURNS: N/A
    Public Sub Refresh()
        Dim sProcName As String = String.Empty

        Try

            ' Load also unloads first, so this call only repeats that step.
            Unload()
            Load()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Sub


    'PURPOSE: Get the number of symbols in all the groups
    'PARAMETERS: N/A
    'RETURNS: The number of symbols in the groups
    Public Function SymbolsCount() As Integer
        Dim sProcName As String = String.Empty

        Try

            Dim oGroup As CCustomGroup
            Dim nSymbols As Integer = 0

            For Each oGroup In mcolGroups.Values
                nSymbols += oGroup.Count
            Next

            SymbolsCount = nSymbols

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Function


    'PURPOSE: Update the file that stores the number of symbols in the groups
    'PARAMETERS: N/A
    'RETURNS: N/A
    Public Sub UpdateSymbolsCount()
        Dim sProcName As String = String.Empty

        Try

            WriteSymbolsCount(SymbolsCount())

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Sub


    'PURPOSE: Read the number of symbols in the groups:
    '           1- Symbols count is a public property so it must be created immediately avoiding performance overload in property gets
    'PARAMETERS: N/A
    'RETURNS: The number of symbols in the groups
    Public Function ReadSymbolsCount() As Integer
        Dim sProcName As String = String.Empty

        Try

            ReadSymbolsCount = ReadSymbolsCount(msPath)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Function


    'PURPOSE: Read the number of symbols in the groups:
    '           1- Symbols count is a public property so it must be created immediately avoiding performance overload in property gets
    'PARAMETERS: sPath - Root path of the groups
    'RETURNS: The number of symbols in the groups
    Public Shared Function ReadSymbolsCount(ByVal sPath As String) As Integer
        Dim sProcName As String = String.Empty

        Try

            ' A missing file or key falls back to "0". The value is parsed in US format so it
            ' reads the same under any regional settings.
            ReadSymbolsCount = modDBUtils.StringToIntegerUS(CIni.LoadStringFromIni(sPath & "\List.info", "General", "Count", "0"))

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Function


    'PURPOSE: Write the number of symbols in the groups
    '           1- Symbols count is a public property so it must be created immediately avoiding performance overload in property gets
    '           2- The number of symbols is written separately by the groups in order to avoid locks when simultaneously updating the groups in different applications
    'PARAMETERS: nCount - The number of symbols in the groups
    'RETURNS: N/A
    Private Sub WriteSymbolsCount(ByVal nCount As Integer)
        CIni.SaveStringToIni(msPath & "\List.info", "General", "Count", modDBUtils.NumericToUS(nCount))
    End Sub


    'PURPOSE: Add a new group
    'PARAMETERS: sSymbol - Symbol Id
    '            sName - Symbol Name
    'RETURNS: The created group
    Public Function AddGroup(ByVal sSymbol As String, ByVal sName As String) As CCustomGroup
        Dim sProcName As String = String.Empty

        Try

            LoadOnDemand()

            Dim oGroup As New CCustomGroup

            oGroup.Initialize(msPath, sSymbol, sName)

            AddGroup(oGroup)

            AddGroup = oGroup

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Function


    'PURPOSE: Add a new Group
    'PARAMETERS: oGroup - Group
    'RETURNS: N/A
    Public Sub AddGroup(ByVal oGroup As CCustomGroup)
        Dim sProcName As String = String.Empty

        Try

            If GroupExists(oGroup.Symbol) Then
                Throw New CException("Group already exists: " & oGroup.ToString)
            End If

            LoadOnDemand()

            oGroup.Save()

            mcolGroups.Add(oGroup)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Sub


    'PURPOSE: Remove a group
    'PARAMETERS: sSymbol - Symbol Id
    'RETURNS: N/A
    Public Sub RemoveGroup(ByVal sSymbol As String)
        Dim sProcName As String = String.Empty

        Try

            LoadOnDemand()

            ' The group file is deleted only for a symbol that is in the collection.
            If mcolGroups.ContainsSymbol(sSymbol) Then
                mcolGroups.Item(sSymbol).Delete()
            End If
            mcolGroups.Remove(sSymbol)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Sub


    'PURPOSE: Remove all the groups from the manager
    'PARAMETERS: bDeleteFolder - If .TRUE, the folder containing the groups will be deleted, otherwise only the files in will be deleted
    'RETURNS: N/A
    Public Sub RemoveAllGroups(ByVal bDeleteFolder As Boolean)
        Dim sProcName As String = String.Empty

        Try

            Dim asFiles() As String
            Dim i As Integer

            asFiles = Directory.GetFiles(msPath, "*.*")
            For i = 0 To asFiles.Length - 1
                File.Delete(asFiles(i))
            Next

            mcolGroups.Clear()

            If bDeleteFolder Then
                Directory.Delete(msPath)
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Sub


    'PURPOSE: Rename a group
    'PARAMETERS: sSymbol - Symbol Id
    '            sNewName - New symbol name
    'RETURNS: N/A
    Public Sub RenameGroup(ByVal sSymbol As String, ByVal sNewName As String)
        Dim sProcName As String = String.Empty

        Try

            LoadOnDemand()

            ' An unknown symbol is ignored without error.
            If Not mcolGroups.ContainsSymbol(sSymbol) Then Exit Sub

            mcolGroups.Item(sSymbol).Rename(sNewName)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Sub


    'PURPOSE: Create a new Group in the database and add it to the database manager
    'PARAMETERS: N/A
    'RETURNS: The new group
    Public Function CreateGroup() As CCustomGroup
        Dim sProcName As String = String.Empty

        Try

            ' With a count of 0 the symbol loop never runs, so the Nothing array is never indexed.
            Dim asSymbols() As CNSSymbol = Nothing
            CreateGroup = CreateGroup(asSymbols, 0)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Function


    'PURPOSE: Create a new Group in the database and add it to the database manager
    'PARAMETERS: aoSymbols - NetStock Symbols to be added to the group
    '            nNumSymbols - Number of symbols to be added to the group
    'RETURNS: The new group
    Public Function CreateGroup(ByRef aoSymbols() As CNSSymbol, ByVal nNumSymbols As Integer) As CCustomGroup
        Dim sProcName As String = String.Empty

        Try

            LoadOnDemand()

            Dim oGroup As CCustomGroup

            Using frmGroupSettings As New frmCustomGroupSettings

                With frmGroupSettings

                    .Initialize(Me)

                    ' Leaving here returns Nothing, and the Using block still disposes the form.
                    If .ShowDialog <> DialogResult.OK Then
                        .Close()
                        Exit Function
                    End If

                    oGroup = New CCustomGroup

                    oGroup.Initialize(msPath, .GroupSymbol, .GroupName)

                End With

            End Using

            Dim i As Integer

            'Add the selected symbols
            For i = 0 To nNumSymbols - 1
                oGroup.AddSymbol(aoSymbols(i))
            Next

            'Save the group
            AddGroup(oGroup)

            'Return the group
            CreateGroup = oGroup

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Function


    'PURPOSE: Duplicate a group
    'PARAMETERS: sSymbol - Symbol Id
    'RETURNS: The new group
    Public Function DuplicateGroup(ByVal sSymbol As String) As CCustomGroup
        Dim sProcName As String = String.Empty

        Try

            LoadOnDemand()

            If Not GroupExists(sSymbol) Then Exit Function

            ' Takes the source group from the already-loaded collection through the Groups
            ' property.
            Dim oGroup As CCustomGroup = Groups(sSymbol)

            Dim oNewGroup As CCustomGroup

            Using frmGroupSettings As New frmCustomGroupSettings

                With frmGroupSettings

                    .Initialize(Me)

                    ' Cancelling returns Nothing. Leaving the Using block disposes the form.
                    If .ShowDialog <> DialogResult.OK Then Exit Function

                    oNewGroup = New CCustomGroup
                    oNewGroup.Initialize(msPath, .GroupSymbol, .GroupName)

                    'Copy the symbols
                    Dim aoSymbols() As CNSSymbol
                    oGroup.GetSymbols(aoSymbols)
                    Dim oSymbol As CNSSymbol
                    ' The symbols are copied into the new group before it is saved, so the new
                    ' file holds them all when it is first written.
                    For Each oSymbol In aoSymbols
                        oNewGroup.AddSymbol(oSymbol)
                    Next

                End With

            End Using

            'Save the group
            AddGroup(oNewGroup)

            'Return the group
            DuplicateGroup = oNewGroup

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Function


    'PURPOSE: Determine if a Group exists
    'PARAMETERS: sSymbol - Symbol Id
    'RETURNS: .TRUE. if the Group exists, otherwise .FALSE.
    Public Function GroupExists(ByVal sSymbol As String) As Boolean
        Dim sProcName As String = String.Empty

        Try

            LoadOnDemand()

            GroupExists = mcolGroups.ContainsSymbol(sSymbol)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try

    End Function


    'PURPOSE: Determine if a Group name exists
    'PARAMETERS: sName - Name
    'RETURNS: .TRUE. if the Group exists, otherwise .FALSE.
    Public Function GroupNameExists(ByVal sName As String) As Boolean
        Dim sProcName As String = String.Empty

        Try

            LoadOnDemand()

            GroupNameExists = mcolGroups.ContainsName(sName)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try

    End Function


    'PURPOSE: Determine if a List exists
    'PARAMETERS: sPath - Path
    '            sName - Name
    'RETURNS: .TRUE. if the List exists, otherwise .FALSE.
    Public Function ListExists(ByVal sPath As String, ByVal sName As String) As Boolean
        Dim sProcName As String = String.Empty

        Try

            ListExists = modAppUtils.DirectoryExists(sPath & "\" & CFileDatabase.SymbolToFile(sName))

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try

    End Function


    'PURPOSE: Rename a list
    'PARAMETERS: sPath - Path
    '            sName - List name
    '            sNewName - New name
    'RETURNS: N/A
    Public Sub RenameList(ByVal sPath As String, ByVal sName As String, ByVal sNewName As String)
        Dim sProcName As String = String.Empty

        Try

            If Not modAppUtils.DirectoryExists(sPath & "\" & CFileDatabase.SymbolToFile(sName)) Then
                Exit Sub
            End If

            Directory.Move(sPath & "\" & CFileDatabase.SymbolToFile(sName), sPath & "\" & CFileDatabase.SymbolToFile(sNewName))

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try

    End Sub


    'PURPOSE: Load the database on-demand only when it is needed
    'PARAMETERS: N/A
    'RETURNS: N/A
    Private Sub LoadOnDemand()
        If mbLoaded Then Exit Sub
        Load()
    End Sub

End Class
