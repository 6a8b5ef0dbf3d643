Option Explicit On

Imports System.Runtime.InteropServices
Imports EldeLin.modOTError
Imports OSDataStoreAPI
Imports OSDataStoreAPI.CResultsMgr
Imports EldeLin

Partial Public Class CVotingSignals
    Inherits CVotingSignalsBase
    Implements IComparable

    '**
    ' Used for summing filters from strategies and block signals (as well as for implementing
    ' optimization constraints).
    '
    Partial Friend Structure TypeFilter
        Implements IComparable

        Public sName As String
        Public sShortName As String
        Public abLongs As Boolean()
        Public abShorts As Boolean()
        Public nNumRec As Integer
        '**
        'Start and EndDate fields not needed, default to EntireHistory

        Public Sub Merge( _
           ByVal tSourceFilter As TypeFilter, _
           ByVal nStartRec As Integer, ByVal nEndRec As Integer, _
           ByVal bOverwriteEntireSection As Boolean)
            'bOverwriteEntireSection is N/A -Signal's - only merges entirely (alternative is to ignore Source)

            'AF/Optimizer bug fix, 6/20/08 and 11/21/08
            'Merge was being called with nStartRec > nEndRec and copying from tSourceFilter had "Index out of bounds exception".
            Dim nCount As Integer = nEndRec - nStartRec + 1
            ' A reversed or empty range (nStartRec > nEndRec) does nothing at all, not even a
            ' resize.
            If nCount > 0 Then
                'If the merge filter is empty, then create an empty dest filter (fix for bug #6410.
                If tSourceFilter.nNumRec = 0 Then
                    ' An empty source makes both arrays zero-length and skips the copy, so no
                    ' index into the source is ever attempted.
                    ReDim Preserve abLongs(-1)
                    ReDim Preserve abShorts(-1)
                    nNumRec = 0
                    Exit Sub
                End If

                'If this filter's size differs, then create an appropriate sized "dest" filter
                If tSourceFilter.nNumRec <> nNumRec Then
                    'Fix for bug #5307
                    ' Can't merge filters of different sizes
                    ' we have several options, none of which are right 100%.  Choose
                    ' to use the size of the calling function's filter bool arrays since THAT'S
                    ' the array that'll actually look at this data.  Choose to just resize "this"
                    ' filter because this is a 2010R1 hack.

                    ReDim Preserve abLongs(tSourceFilter.nNumRec - 1)
                    ' Preserve keeps the leading entries that fit the source size and sets any
                    ' added entries to False, so records outside nStartRec..nEndRec keep their
                    ' old flags.
                    ReDim Preserve abShorts(tSourceFilter.nNumRec - 1)
                End If

                ' The same index range is copied in place, so nEndRec must be below the
                ' source's record count. For example, nStartRec 10 and nEndRec 19 give nCount
                ' 10 and copy indices 10 to 19 of both arrays.
                System.Array.Copy(tSourceFilter.abLongs, nStartRec, abLongs, nStartRec, nCount)
                System.Array.Copy(tSourceFilter.abShorts, nStartRec, abShorts, nStartRec, nCount)
                ' After a merge, the record count always follows the source.
                nNumRec = tSourceFilter.nNumRec
            End If
        End Sub

        Public Function CompareTo(ByVal oObj As Object) As Integer Implements IComparable.CompareTo
            'Returns: -1 if Me < oObj
            '          0 if Me = oObj
            '          1 if Me > oObj 

            If oObj Is Nothing Then Return 1

            If TypeOf oObj Is TypeFilter Then
                Dim tFilter1 As TypeFilter = CType(oObj, TypeFilter) 'to avoid many casts below

                'Compare the prims, returning immediately if not equal
                Dim nResult, i As Integer
                ' A non-zero result is treated as True, so the first differing field decides
                ' the order.
                nResult = String.Compare(sName, tFilter1.sName) : If nResult Then Return nResult
                nResult = String.Compare(sShortName, tFilter1.sShortName) : If nResult Then Return nResult
                ' Counts are compared before the arrays, so the loop below only runs when both
                ' filters hold the same nNumRec.
                nResult = nNumRec.CompareTo(tFilter1.nNumRec) : If nResult Then Return nResult

                'Compare the arrays
                'AF/Optimizer bug fix, 6/20/08 and 11/21/08
                'Comparing filters was causing "Index out of bounds exception" if the first was empty and 2nd was not.
                For i = 0 To nNumRec - 1
                    ' Boolean ordering puts False before True.
                    nResult = abLongs(i).CompareTo(tFilter1.abLongs(i)) : If nResult Then Return nResult
                    nResult = abShorts(i).CompareTo(tFilter1.abShorts(i)) : If nResult Then Return nResult
                Next

                Return 0
            Else
                ' Nothing returns 1 above, and only a non-TypeFilter argument gets here.
                Throw New ArgumentException("Invalid object type (!=TypeFilter).", oObj.ToString)
            End If
        End Function

        Public Sub ToBinary(ByVal oBin As System.IO.BinaryWriter)
            StringToBinary(sName, oBin)
            StringToBinary(sShortName, oBin)
            oBin.Write(nNumRec)
            ' Each record writes its long flag then its short flag, interleaved. FromBinary
            ' reads them back in that order.
            For i As Integer = 0 To nNumRec - 1
                oBin.Write(abLongs(i))
                oBin.Write(abShorts(i))
            Next
        End Sub
        Public Sub FromBinary(ByVal oBin As System.IO.BinaryReader, _
                              ByVal adOriginalDates() As Date, ByVal adActualDates() As Date)
            sName = StringFromBinary(oBin)
            sShortName = StringFromBinary(oBin)

            ' The layout must match ToBinary exactly: name, short name, count, then one
            ' long/short pair per record.
            nNumRec = oBin.ReadInt32()
            ReDim abLongs(nNumRec - 1)
            ReDim abShorts(nNumRec - 1)
            Dim nFileIndex As Integer = 0
            For i As Integer = 0 To nNumRec - 1
                'AF/IQ bug fix: 8/25/06
                'Must convert the dp record from original file data to new .dat data
                'in case signals were added to the historical data
                'AF/FastTrack:  Mark grid darabases with 0 rec for Signals, so skip saved F/T with 0 rec
                Dim nNewRec As Integer = CVotingSignals.TypeSignals.ConvertDPRecord(i, adOriginalDates, adActualDates)
                ' Both flags are read even for a dropped record, so the reader stays aligned
                ' on the next long/short pair.
                Dim bLongSig As Boolean = oBin.ReadBoolean
                Dim bShortSig As Boolean = oBin.ReadBoolean
                ' A negative converted record drops that day. Kept days are packed to the
                ' front in their original order.
                If nNewRec >= 0 Then
                    'If the .ini file has a indication that the block is still active on this day,
                    ' then add data for this day...
                    abLongs(nFileIndex) = bLongSig
                    abShorts(nFileIndex) = bShortSig
                    nFileIndex += 1
                End If
            Next
            ' For example, 5 stored records with 2 dropped leave nNumRec at 3. If none are
            ' kept, both arrays become zero-length and nNumRec becomes 0.
            If nNumRec <> nFileIndex Then
                'Trim the signal data to the days that were actually kept
                ReDim Preserve abLongs(nFileIndex - 1)
                ReDim Preserve abShorts(nFileIndex - 1)
                nNumRec = nFileIndex
            End If
        End Sub

    End Structure

End Class


'************************************************************
' CVotingTree
'
'   This class is used to create a "tree" of alogoirhm objects
'   that are connected to each other.
'
'************************************************************
Partial Public Class CVotingTree
    Implements IComparable

    '************************************************************
    ' Properties
    '************************************************************
    Public maoTree() As CVotingTree
    Public mdSettingsDate As Date
    Public msSetup As String
    Public msTemplate As String
    Public moBlock As CStrategyBlockBase

    ''' <summary>
    ''' A node with no block and no children yet (Load or LoadTree fills it).
    ''' </summary>
    Public Sub New()
        maoTree = New CVotingTree() {}
    End Sub

    ''' <summary>
    ''' A node for oBlock, known in the strategy as sUniqueID, with nNumChildren empty child slots.
    ''' </summary>
    Public Sub New(ByVal oBlock As CStrategyBlockBase, ByVal sUniqueID As String, ByVal nNumChildren As Integer)
        moBlock = oBlock
        moBlock.UniqueID = sUniqueID
        ReDim maoTree(nNumChildren - 1)
    End Sub

    '************************************************************
    ' Functions
    '************************************************************
    Public Sub Load(ByVal sPath As String, ByVal sIniTable As String, ByVal sPassWord As String)
        Dim sNativeInfo As String = String.Empty

        Try

            ' This overload loads with no DAO database.
            Load(sPath, sIniTable, sPassWord, Nothing)

        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

            ' The filter runs before unwinding so native exception details can be captured.
            ' This catch block logs and does not rethrow, so the caller sees a partly loaded
            ' tree.
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try
    End Sub
    Public Sub Load(ByVal sPath As String, ByVal sIniTable As String, ByVal sPassWord As String, _
      ByVal oDB As DAO.Database)
        Dim sNativeInfo As String = String.Empty
        Dim oIni As OSUtility.CIni = Nothing

        ' CheckVersion may clear General/Setup, so it has to run before msSetup is read below.
        ' Dispose sits in the Finally, so it runs even if a load step throws.
        Try

            ' Open the file.
            oIni = New OSUtility.CIni(sPath, sIniTable, sPassWord, oDB)

            ' Handles backwards compatibility
            CheckVersion(sPath, oIni)

            ' Figure out what the starting block is.
            Dim sSection As String = Trim(oIni.LoadData("Start", "Section", ""))

            ' If a starting section was specified...
            If Len(sSection) > 0 Then
                ' Load tree.
                LoadTree(oIni, Me, sSection)
            End If

            ' Load date when settings were last updated
            mdSettingsDate = oIni.LoadData("General", "SettingsDate", Now)

            ' Load the setup that the voting was generated by.
            msSetup = oIni.LoadData("General", "Setup", "")

            ' Load the template that was used to create this voting.
            msTemplate = oIni.LoadData("General", "Template", "")

        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        Finally
            ' Dispose of the ini file.
            If Not oIni Is Nothing Then oIni.Dispose()
        End Try
    End Sub

    Public Sub Save(ByVal sPath As String, ByVal sIniTable As String)
        Dim sNativeInfo As String = String.Empty
        Dim oIni As OSUtility.CIni = Nothing

        Try

            ' Open the file.
            oIni = New OSUtility.CIni(sPath, sIniTable)

            ' If there is no root strategy, save as such.
            If moBlock Is Nothing Then
                ' An empty start section is how Load recognises a tree with no root. It then
                ' skips LoadTree and leaves moBlock unset.
                oIni.SaveData("Start", "Section", "")
            Else
                ' Save the section that this tree starts from.
                oIni.SaveData("Start", "Section", moBlock.UniqueID)

                ' Save the blocks in the tree.
                SaveTree(oIni, Me)
            End If

            ' Save the date that these settings were saved for upgradability.
            oIni.SaveData("General", "SettingsDate", Now())

            ' Save the setup that this voting was generated by.
            oIni.SaveData("General", "Setup", msSetup)

            ' Save the template that was used to create this voting.
            oIni.SaveData("General", "Template", msTemplate)

        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        Finally
            ' Dispose of the ini file.
            If Not oIni Is Nothing Then oIni.Dispose()
        End Try
    End Sub

    Public Function Exists(ByVal sUniqueID As String) As Boolean
        Dim sNativeInfo As String = String.Empty

        Try

            Exists = ExistsTree(sUniqueID, Me)

        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try
    End Function

    Public Function DetermineRank() As Integer
        'Purpose: For each tree collection (signal, filter, trading model) determine how many
        '         other trees its referenced in.

        Dim sNativeInfo As String = String.Empty
        Try

            ' Errors inside the list build are logged by GetTreeCollection itself, not here.
            Dim oTreeCollection As SortedList = GetTreeCollection()

            Dim i As Integer
            Dim oTree As CVotingTree
            Dim nCount As Integer

            For i = 0 To oTreeCollection.Count - 1
                oTree = CType(oTreeCollection.GetByIndex(i), CVotingTree)
                If oTree.maoTree.GetLength(0) > 0 Then
                    ' Each node with children adds one less than its child count. For example,
                    ' a root with 3 children, one of which has 2, gives (3-1)+(2-1) = 3.
                    nCount += (oTree.maoTree.GetLength(0) - 1)
                End If
            Next

            DetermineRank = nCount

        Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    Public Function GetTreeCollection() As SortedList
        Dim sNativeInfo As String = String.Empty

        Try

            Dim oSortedList As New SortedList()
            BuildSortedList(Me, oSortedList)
            Return oSortedList

        Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    Private Sub BuildSortedList(ByVal oExistingTree As CVotingTree, ByVal oSortedList As SortedList)
        If Not (oExistingTree.moBlock Is Nothing) Then
            ' SortedList.Add throws on a duplicate key. If two nodes carry the same UniqueID,
            ' for example one section linked twice, building the list fails.
            oSortedList.Add(oExistingTree.moBlock.UniqueID, oExistingTree)

            ' For each child tree, call this function on it (ensures recurion).
            For i As Integer = 0 To oExistingTree.maoTree.Length - 1
                ' Recursion stops at nodes without a block, so their children are never
                ' listed.
                BuildSortedList(oExistingTree.maoTree(i), oSortedList)
            Next i
        End If
    End Sub


    Public Function GetStrategies() As SortedList
        Dim sNativeInfo As String = String.Empty

        Try

            Dim oFilterTreeCollection As New SortedList
            Dim oFilterCollection As New SortedList

            BuildSortedList(Me, oFilterTreeCollection)

            ' Keys are UniqueIDs, so the result maps each UniqueID to its block in key order.
            For Each oTree As CVotingTree In oFilterTreeCollection.Values
                If Not (oTree.moBlock Is Nothing) Then
                    oFilterCollection.Add(oTree.moBlock.UniqueID, oTree.moBlock)
                End If
            Next

            Return oFilterCollection

        Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function
    Public Function IsCircularReference(ByVal oTree As CVotingTree) As Boolean

        Dim sNativeInfo As String = String.Empty

        Try

            ' A tree with no children never counts as a match, even against an identical tree.
            If Me.maoTree.Length = 0 Then
                Return False
            Else
                If oTree.maoTree.Length <> Me.maoTree.Length Then Return False

                Dim bAtTreebottom As Boolean = False

                Return IsCircularReference(oTree, Me, bAtTreebottom)
            End If

        Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function
    Protected Function IsCircularReference(ByVal oTree As CVotingTree, ByVal oCurrentTree As CVotingTree, _
            ByRef bTreeBottom As Boolean) As Boolean
        'Purpose: determine if two trees are the same or not   (used in determining if any
        '         throwaways (002 statically referenced indicators and indicator models) can be removed.

        Dim bResult As Boolean = True 'Init True
        ' Two nodes match only with the same child count and the same UniqueID, checked
        ' recursively child by child in order.
        If oTree.maoTree.Length = oCurrentTree.maoTree.Length And _
            oTree.moBlock.UniqueID = oCurrentTree.moBlock.UniqueID Then
            If oCurrentTree.maoTree.Length = 0 Then
                bTreeBottom = True
                Return True 'No more tree but so far equal.
            Else
                bResult = True
            End If
        Else
            Return False
        End If


        ' Children are compared pairwise at the same index, and the first mismatch returns
        ' False.
        For i As Integer = 0 To oTree.maoTree.Length - 1
            If IsCircularReference(oTree.maoTree(i), oCurrentTree.maoTree(i), bTreeBottom) = True Then
                If i < oTree.maoTree.Length - 1 Then
                    bResult = bResult And True
                Else
                    ' bTreeBottom is shared ByRef across the whole recursion and is set once
                    ' any matching leaf is reached.
                    If bTreeBottom Then
                        Return True
                    Else
                        Return bResult And True
                    End If
                End If
            Else
                Return False
            End If
        Next

    End Function

    '************************************************************
    ' Private Functions
    '************************************************************
    Private Sub LoadTree(ByVal oIni As OSUtility.CIni, ByVal oTree As CVotingTree, ByVal sSection As String)
        Dim sProgID As String = Nothing
        Dim nNumConnections As Integer
        Dim nIndex As Integer
        Dim sConnectSection As String

        Try
            ' Load the program id.
            sProgID = Trim(oIni.LoadData(sSection, "ProgID", ""))
            ' With no ProgID, the node keeps moBlock Nothing and its child array untouched.
            If Len(sProgID) = 0 Then
                'Exit before setting oTree.moBlock
                Exit Sub
            End If

            'Added for error log tracking
            sProgID = CVotingEngineLib.ProgIDFixup(sProgID, "OSVotingEngine")

            ' Create the block.
            oTree.moBlock = CVotingEngineLib.CreateStrategyBlock(sProgID)
            ' The section name becomes the UniqueID, so SaveTree writes the block back under
            ' the same section.
            oTree.moBlock.UniqueID = sSection


            ' Find out out many children to look for.
            nNumConnections = oIni.LoadData(sSection, "NumConnections", 0)

            ' A count of 0 gives a zero-length child array, not Nothing.
            ReDim oTree.maoTree(nNumConnections - 1)

            ' If there are no children, return.
            If nNumConnections <= 0 Then
                Return
            End If

            ' For each child...
            For nIndex = 0 To oTree.maoTree.Length - 1
                ' Get the child's section.
                sConnectSection = oIni.LoadData(sSection, "Link_" & nIndex.ToString(), "")

                ' Create a new tree to put these in.
                oTree.maoTree(nIndex) = New CVotingTree

                ' Get the child.
                LoadTree(oIni, oTree.maoTree(nIndex), sConnectSection)
            Next nIndex

        Catch e As Exception
            ' The ProgID being created is logged before rethrowing, so Load's handler receives
            ' the failure.
            Log("Creating Program ID " & sProgID)
            Throw e
        End Try
    End Sub

    Private Sub SaveTree(ByVal oIni As OSUtility.CIni, ByVal oTree As CVotingTree)
        If Not (oTree.moBlock Is Nothing) Then
            Dim sSection As String = oTree.moBlock.UniqueID

            ' The full type name is stored as ProgID. On load it passes through ProgIDFixup
            ' and CreateStrategyBlock.
            oIni.SaveData(sSection, "ProgID", oTree.moBlock.GetType.ToString)
            oIni.SaveData(sSection, "NumConnections", oTree.maoTree.Length)

            ' For each child tree, call this function on it (ensures recurion).
            For i As Integer = 0 To oTree.maoTree.Length - 1
                ' Every child must have a block here, because its UniqueID is written as the
                ' link. A child reached twice is saved twice under the same section.
                oIni.SaveData(sSection, "Link_" & i.ToString(), oTree.maoTree(i).moBlock.UniqueID)
                SaveTree(oIni, oTree.maoTree(i))
            Next i
        End If
    End Sub

    ''' <summary>
    ''' This returns False when the node is Nothing, has no block, or no descendant matches.
    ''' </summary>
    Private Function ExistsTree(ByVal sUniqueID As String, ByVal oTree As CVotingTree) As Boolean
        ' Only do something if the tree is not nothing.
        If Not (oTree Is Nothing) AndAlso Not (oTree.moBlock Is Nothing) Then

            ' Determine if we've found a match.
            If StrComp(oTree.moBlock.UniqueID, sUniqueID, CompareMethod.Text) = 0 Then
                ' The match is case-insensitive, unlike the SortedList keys used by
                ' GetTreeCollection.
                Return True
            Else
                ' Look in any children.
                For i As Integer = 0 To oTree.maoTree.Length - 1
                    If ExistsTree(sUniqueID, oTree.maoTree(i)) Then
                        Return True
                    End If
                Next i
            End If
        End If
    End Function
    Public Function Clone() As CVotingTree
        Dim sNativeInfo As String = String.Empty

        Try
            Return CloneTree(Me)

        Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try

    End Function
    Private Function CloneTree(ByVal oOriginal As CVotingTree) As CVotingTree
        Dim oNew As CVotingTree
        If Not oOriginal.moBlock Is Nothing Then
            ' The clone gets the same UniqueID and a child array of the same length.
            oNew = New CVotingTree(oOriginal.moBlock, oOriginal.moBlock.UniqueID, oOriginal.maoTree.Length)
            ' Besides block and children, only mdSettingsDate is carried over. msSetup and
            ' msTemplate are not set on the clone.
            oNew.mdSettingsDate = oOriginal.mdSettingsDate
            For i As Integer = 0 To oOriginal.maoTree.Length - 1
                ' Nothing children stay Nothing in the clone.
                If Not oOriginal.maoTree(i) Is Nothing Then oNew.maoTree(i) = CloneTree(oOriginal.maoTree(i))
            Next
        Else
            ' A node without a block is cloned without its children.
            oNew = New CVotingTree
            oNew.mdSettingsDate = oOriginal.mdSettingsDate
        End If
        Return oNew
    End Function

    Private Sub CheckVersion(ByVal sPath As String, ByVal oIni As OSUtility.CIni)
        ' Perform the root algorithm check.
        If Trim(oIni.LoadData("Default", "Version", "")) = "2004 R1" Then
            ' Only files marked "2004 R1" reach here. The version is then rewritten, so later
            ' loads skip this check.
            Dim sFilename As String = System.IO.Path.GetFileNameWithoutExtension(sPath)
            Dim sSetup As String = oIni.LoadData("General", "Setup", "")

            ' Setup is cleared only for these three stock file/setup pairs, and the name match
            ' ignores case.
            If (String.Compare(sFilename, "Breakout (Stocks)", True) = 0 AndAlso _
                String.Compare(sSetup, "Breakout", True) = 0) OrElse _
                (String.Compare(sFilename, "Reversal (Stocks)", True) = 0 AndAlso _
                String.Compare(sSetup, "Reversal", True) = 0) OrElse _
                (String.Compare(sFilename, "Trending (Stocks)", True) = 0 AndAlso _
                String.Compare(sSetup, "Trending", True) = 0) Then

                ' Voting has changed since last time, not compatible.
                oIni.SaveData("General", "Setup", "")
            End If

            ' Save the version.
            oIni.SaveData("Default", "Version", "2010 R2")
        End If
    End Sub
    '************************************************************
    'Compare the number of children, the block's UniqueID and then each child tree.
    '************************************************************
    Public Function CompareTo(ByVal oObj As Object) As Integer Implements IComparable.CompareTo
        'Returns: -1 if Me < oObj
        '          0 if Me = oObj
        '          1 if Me > oObj 

        Dim sNativeInfo As String = String.Empty

        Try

            If oObj Is Nothing Then Return 1

            If TypeOf oObj Is CVotingTree Then
                Dim ovotingTree1 As CVotingTree = CType(oObj, CVotingTree) 'to avoid many casts below

                'Compare the prims, returning immediately if not equal
                Dim nResult, i As Integer
                ' Child count decides first, so a tree with more children always sorts higher
                ' regardless of UniqueID.
                nResult = maoTree.Length.CompareTo(ovotingTree1.maoTree.Length) : If nResult Then Return nResult

                'If this is a block, then compare further
                If Not moBlock Is Nothing Then
                    ' A node with a block sorts after one without.
                    If ovotingTree1.moBlock Is Nothing Then Return 1
                    nResult = moBlock.UniqueID.CompareTo(ovotingTree1.moBlock.UniqueID) : If nResult Then Return nResult

                    'Compare the arrays
                    For i = 0 To maoTree.Length - 1
                        ' Child trees are compared recursively in index order.
                        nResult = maoTree(i).CompareTo(ovotingTree1.maoTree(i)) : If nResult Then Return nResult
                    Next

                ElseIf Not ovotingTree1.moBlock Is Nothing Then
                    ' Two block-less nodes with equal child counts compare equal without
                    ' looking at their children.
                    Return -1
                End If

                'if compared equal
                Return 0
            Else
                Throw New ArgumentException("Invalid object type (!=CVotingTree).", oObj.ToString)
            End If

        Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

End Class
