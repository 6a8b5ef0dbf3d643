' Writes custom folders and symbol lists to an XML document and rebuilds them from one, both for
' backup files in the OmniScan data folder and for user-chosen export files. Writing starts with
' CreateXMLListDefinition, which opens the OmniScan root through CreateXMLOmniScanNode and then
' nests Folder and SymbolList elements into an in-memory XmlTextWriter; the resulting string is
' then saved to disk. RestoreFromBackup snapshots the database tables and deletes the folders with
' negative numeric IDs. It then loads the backup file through RestoreBackupFile and
' CreateOmniScanObjectsFromXML, and reverts the snapshot if a step fails. The bForRestore flag
' chooses between keeping stored IDs, start lists and script text as they are, or resolving start
' lists and regenerating the script as an import.
Imports System.Collections.Specialized
Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Text
Imports System.Windows.Forms
Imports System.Xml
Imports ICSharpCode
Imports EldeLin.modOTError
Imports EldeLin.modLocalize
Imports OSEditor
Imports OSUtility.modAppUtils
Imports OSUtility.modDBUtils
Imports OSUtility.modLegacyUtil
Imports OSUtility.modUtility
Imports OSUtility.modVBUtils
Imports OSUtility.modXmlUtils
Imports OSUtility.OSDate
Imports OSVendorUtils
Imports EldeLin
Imports EldeLin.modMain
Imports OSIndicators
Imports OSUtility
Imports OSUtility.CIni
Imports OSUtility.modCRC32
Imports OSUtility.modFileUtil

Partial Public Class CSymbolListManager

    ''' <summary>
    ''' Builds a folder for each Folder node, saves it, then builds and saves its SymbolList
    ''' children, so nothing is added in memory unless its database insert succeeded. Returns True
    ''' even when single folders or lists fail.
    ''' </summary>
    Private Function CreateOmniScanObjectsFromXML(oOmniScanNode As XmlNode, ByVal bForRestore As Boolean) As Boolean

        Dim iFolderIndex As Integer
        Dim oFolder As CSymbolListFolder
        Dim oSymbolList As CSymbolList
        Dim oListNode As XmlNode
        Dim oFolderNode As XmlNode
        Dim nListID As Long

        ' iFolderIndex starts at 0, so imported folders go to the front of Folders in file order:
        ' with two folders A and B in the file, A lands at index 0 and B at 1, and the existing
        ' folders move after them.
        For Each oFolderNode In oOmniScanNode.SelectNodes("Folder")

            oFolder = CreateFolderFromXML(oFolderNode, bForRestore)
            If Not oFolder Is Nothing Then

                'Set a new folder ID... This is needed because say that you export a user's folder to somebody else
                'and the other user also has that number... That would give you a Dup on the backup file!!!
                oFolder.FolderID = Convert.ToString(GetNewID_DAO(False, EldeLin.ILanraFenList.enuListType.enuCustomList))
                ' When the folder cannot be saved, none of its lists are processed either.
                If AddFolderToDB(oFolder) Then
                    Folders.Insert(iFolderIndex, oFolder)
                    iFolderIndex += 1

                    For Each oListNode In oFolderNode.SelectNodes("SymbolList")

                        oSymbolList = CreateListFromXML(oListNode, "", bForRestore)
                        If Not oSymbolList Is Nothing Then
                            oSymbolList.FolderID = oFolder.FolderID

                            '---------------------------------------------------------------------------------------------------------
                            'Get/Import custom lists using the same List ID they were exported/backed-up with.
                            If oSymbolList.ListID.Length <= 0 OrElse Not Long.TryParse(oSymbolList.ListID, nListID) Then oSymbolList.ListID = Convert.ToString(GetNewID(True, EldeLin.ILanraFenList.enuListType.enuCustomList))
                            ' The check just before this line keeps the stored ID when it parses
                            ' as a Long, so "-7" is kept, while an empty or non-numeric ID such as
                            ' "abc" is replaced by a new custom-list ID. The list then becomes its
                            ' own parent.
                            oSymbolList.ParentListID = oSymbolList.ListID
                            ' Date.MinValue clears the last calculation time for every list built
                            ' here.
                            oSymbolList.LastCalculated = Date.MinValue
                            ' The list's symbols are selected from ScanSymbols by its own ID; for
                            ' ListID 12 the text ends in "WHERE [ScanId]=12))".
                            oSymbolList.SQLText = "([Symbols].[Symbol] IN (SELECT [Symbol] FROM [ScanSymbols] WHERE [ScanId]=" & oSymbolList.ListID & "))"
                            '---------------------------------------------------------------------------------------------------------
                            If AddListToDB(oSymbolList) Then
                                ' Only lists that were stored in the database join the folder.
                                oFolder.AddList(oSymbolList)
                            End If

                        End If

                    Next

                End If

            End If

        Next

        ' Runs once, after every imported folder and list is in place, and over the whole Folders
        ' collection rather than only the imported folders.
        ConvertStartListsToObjects(Me.Folders, True)
        Return True

    End Function

    ''' <summary>
    ''' The folder name is made unique against the existing Folders through FindNewFolderName. Each
    ''' flag is on for any value other than "0", which matches the "-1"/"0" values that
    ''' CreateXMLFolderNode writes.
    ''' </summary>
    Private Function CreateFolderFromXML(oFolderNode As XmlNode, ByVal bForRestore As Boolean) As CSymbolListFolder

        Dim oFolder As CSymbolListFolder

        'Set the folder name to a unique name
        oFolder = New CSymbolListFolder(FindNewFolderName(Folders, GetXMLValue(oFolderNode, "@folderName"))) With {
            .IsViewable = GetXMLValue(oFolderNode, "isViewable") <> "0",
            .IsEditable = GetXMLValue(oFolderNode, "isEditable") <> "0",
            .IsDeletable = GetXMLValue(oFolderNode, "isDeletable") <> "0"}

        Return oFolder

    End Function



    ''' <summary>
    ''' Builds one custom list from a SymbolList node without saving it. On import, the names of
    ''' start lists that cannot be resolved are appended to sStartListsNotFound, one per line with a
    ''' leading tab, for example vbTab &amp; "My List" &amp; vbCrLf.
    ''' </summary>
    Private Function CreateListFromXML(xmlSymbolListNode As XmlNode, ByRef sStartListsNotFound As String, ByVal bForRestore As Boolean) As CSymbolList

        Dim oSymbolList As CSymbolList
        Dim oStartListNode As XmlElement
        Dim oCriteriaRuleNode As XmlElement

        Dim sListID As String
        Dim sListName As String
        Dim sProfile As String

        Dim oCriteriaRule As CCriteriaRule
        Dim oStartList As CSymbolList
        Dim oScriptNode As XmlNode
        Dim sValue As String

        ' The stored name goes through FindNewListName, so it may not be kept as it stands.
        oSymbolList = New CSymbolList(FindNewListName(GetXMLValue(xmlSymbolListNode, "@listName"), False))
        If bForRestore Then
            ' Only a restore takes the stored ID; an import leaves the ID to
            ' CreateOmniScanObjectsFromXML.
            oSymbolList.ListID = GetXMLValue(xmlSymbolListNode, "@listID")
        End If
        oSymbolList.ListType = EldeLin.ILanraFenList.enuListType.enuCustomList
        oSymbolList.Description = oSymbolList.ListName
        oSymbolList.Count = 0
        oSymbolList.BasedOn = GetXMLValue(xmlSymbolListNode, "@basedOn")

        sValue = GetXMLValue(xmlSymbolListNode, "@periodicity")
        ' Periodicity and compression are set only when the stored value is numeric; otherwise the
        ' list keeps its own default.
        If IsNumeric(sValue) Then oSymbolList.Periodicity = CType(CInt(sValue), EldeLin.enuPeriodicity)

        sValue = GetXMLValue(xmlSymbolListNode, "@compression")
        If IsNumeric(sValue) Then oSymbolList.Compression = CInt(sValue)

        oSymbolList.IsViewable = GetXMLValue(xmlSymbolListNode, "isViewable") <> "0"
        oSymbolList.IsEditable = GetXMLValue(xmlSymbolListNode, "isEditable") <> "0"
        oSymbolList.IsDeletable = GetXMLValue(xmlSymbolListNode, "isDeletable") <> "0"
        ' Restored lists start as not analyzed; RestoreBackupFile later calls SetListsAnalyzedFlag
        ' when a profile is loaded.
        oSymbolList.IsAnalyzed = Not bForRestore
        oSymbolList.IsAlwaysAnalyzed = False

        For Each oStartListNode In xmlSymbolListNode.SelectNodes("OmniScript/StartLists/StartList")

            sListID = GetXMLValue(oStartListNode, "@listID")
            sListName = GetXMLValue(oStartListNode, "@listName")
            sProfile = GetXMLValue(oStartListNode, "@profile")

            ' A restore keeps each start list as raw ID, name and profile text, while an import
            ' turns each one into a list object.
            If bForRestore Then
                oSymbolList.AddStartList(sListID, sListName, sProfile)
            Else

                ' A profile takes precedence over the ID and is turned into a list. Without a
                ' profile, only a numeric ID above 0 is looked up, so "0", "-3" or "" count as not
                ' found.
                If sProfile <> String.Empty Then
                    'Save the profile to a List that can be used as a START LIST...
                    oStartList = CreateMySymbolsListFromProfile(sListID, sListName, sProfile)
                ElseIf IsNumeric(sListID) AndAlso CInt(sListID) > 0 Then
                    oStartList = FindListByIDForImport(sListID, sListName)
                Else
                    oStartList = Nothing
                End If

                If Not oStartList Is Nothing Then
                    oSymbolList.StartLists.AddList(oStartList)
                Else
                    sStartListsNotFound &= vbTab & sListName & vbCrLf
                End If

            End If

        Next

        ' Each criteria rule is rebuilt from its node with its symbol count reset to 0.
        For Each oCriteriaRuleNode In xmlSymbolListNode.SelectNodes("OmniScript/CriteriaRules/CriteriaRule")
            oCriteriaRule = New CCriteriaRule("")
            oCriteriaRule = CreateCriteriaRuleFromXML(oCriteriaRuleNode, True)
            oCriteriaRule.SymbolCount = 0
            oSymbolList.CriteriaRules.Add(oCriteriaRule)
        Next

        oScriptNode = xmlSymbolListNode.SelectSingleNode("OmniScript")

        ' Missing script settings take defaults: an update interval of 300, periodic updates only
        ' when BasedOn is "T" or "M", sort order "ASC" and 50 top members.
        sValue = GetXMLValue(oScriptNode, "@updateInterval")
        If sValue <> String.Empty Then
            oSymbolList.UpdateInterval = StringToIntegerUS(sValue)
        Else
            oSymbolList.UpdateInterval = 300
        End If

        sValue = GetXMLValue(oScriptNode, "@updatePeriodically")
        If sValue <> String.Empty Then
            oSymbolList.UpdatePeriodically = StringToIntegerUS(sValue) <> 0
        Else
            oSymbolList.UpdatePeriodically = TIIf(oSymbolList.BasedOn = "T" Or oSymbolList.BasedOn = "M", True, False)
        End If

        sValue = GetXMLValue(oScriptNode, "@sortOrder")
        If sValue <> String.Empty Then
            oSymbolList.SortOrder = sValue
        Else
            oSymbolList.SortOrder = "ASC"
        End If

        sValue = GetXMLValue(oScriptNode, "@topMembers")
        If sValue <> String.Empty Then
            oSymbolList.TopSymbolsCount = StringToIntegerUS(sValue)
        Else
            oSymbolList.TopSymbolsCount = 50
        End If

        ' Sort criteria are loaded from the script's SortCriterias node into the list.
        LoadOmniScriptSortCriteria(xmlSymbolListNode.SelectSingleNode("OmniScript/SortCriterias"), oSymbolList, False)

        ' A restore keeps the stored OmniScript XML exactly as written. An import regenerates the
        ' script from the rebuilt object, so it reflects the resolved start lists and the defaults
        ' set above.
        If bForRestore Then
            oSymbolList.Script = xmlSymbolListNode.SelectSingleNode("OmniScript").OuterXml
        Else
            oSymbolList.Script = CreateOmniScript(oSymbolList, True)
        End If

        Return oSymbolList

    End Function

    ''' <summary>
    ''' Writes every folder in oFolderColl, with its lists, to the fixed manual or automatic backup
    ''' file in the OmniScan data folder, replacing an earlier backup of the same kind. Returns
    ''' False and warns the user if the XML is empty or the folder is missing.
    ''' </summary>
    Private Function BackupSymbolLists(oFolderColl As CSymbolListFolderCollection, bManual As Boolean) As Boolean

        Dim sXMLDefinition As String = ""
        Dim sWriterString As String = ""

        Dim oWriter As StreamWriter

        If Not CreateXMLListDefinition(sXMLDefinition, oFolderColl) Then

            NSMsgBox("The OmniScan lists failed to export correctly." & vbCrLf & vbCrLf &
                   "OmniScan List backup was not performed.", MsgBoxStyle.Exclamation, "OmniScan Backup")

            Return False

        Else
            If DirectoryExists(GetOmniScanApplicationDataPath) Then

                ' The same file name choice is used by OmniScanBackupExists and RestoreFromBackup,
                ' so the three must stay in step.
                sWriterString = GetOmniScanApplicationDataPath() & TIIf(bManual, BACKUP_LISTS_FILENAME_MANUAL, BACKUP_LISTS_FILENAME_AUTO)

                oWriter = New StreamWriter(sWriterString)

                oWriter.Write(sXMLDefinition)
                oWriter.Flush()
                oWriter.Close()
                Return True

            Else
                NSMsgBox("Export path not found. The OmniScan lists failed to export correctly." & vbCrLf & vbCrLf &
                    "OmniScan List backup was not performed.", MsgBoxStyle.Exclamation, "OmniScan Backup")

                Return False

            End If

        End If

    End Function

    Private Function ExportSymbolLists(ByVal oSymbolList As CSymbolList, ByVal bSilent As Boolean) As Boolean

        NSMsgBox("The OmniScan list '" & oSymbolList.ListName & "'" & vbCrLf &
                        "failed to export correctly.", MsgBoxStyle.Exclamation, "OmniScan Export")

        Return False

    End Function

    ''' <summary>
    ''' Exports the given lists to a file the user picks. The suggested name is "OmniScanListBackup"
    ''' for more than one list, and the single list's ListFileName otherwise.
    ''' </summary>
    Private Function ExportSymbolLists(ByVal oSymbolListCol As CSymbolListCollection, ByVal bSilent As Boolean) As Boolean

        Dim sXMLDefinition As String = ""
        Dim sDefaultFileName As String = ""

        If Not CreateXMLListDefinition(sXMLDefinition, oSymbolListCol) Then

            NSMsgBox("The OmniScan lists failed to export correctly." & vbCrLf & vbCrLf &
                   "OmniScan List backup was not performed.", MsgBoxStyle.Exclamation, "OmniScan Export")

        Else

            If oSymbolListCol.Count > 1 Then
                sDefaultFileName = "OmniScanListBackup"
            Else
                sDefaultFileName = oSymbolListCol.Item(0).ListFileName
            End If

            If SaveXMLListDefinition(sXMLDefinition, sDefaultFileName, False) Then Return True

        End If

        Return False

    End Function

    ''' <summary>
    ''' Returns False when the user cancels the save dialog; otherwise writes the text unchanged to
    ''' the chosen path.
    ''' </summary>
    Private Function SaveXMLListDefinition(sXMLListDefinition As String, ByVal sDefaultFileName As String, bEncode As Boolean) As Boolean

        Dim sFileName As String = ""
        Dim oWriter As StreamWriter

        If (GetSaveFileName(sFileName, GetOmniScanApplicationDataPath(), sDefaultFileName)) Then

            oWriter = New StreamWriter(sFileName)
            oWriter.Write(sXMLListDefinition)
            oWriter.Flush()
            oWriter.Close()
            Return True

        End If

        Return False

    End Function

    ''' <summary>
    ''' Resolves to an OmniScan subfolder under UserAppPath and creates it if needed. If creation
    ''' throws, it falls back to UserAppPath itself.
    ''' </summary>
    Private Function GetOmniScanApplicationDataPathV1() As String

        GetOmniScanApplicationDataPathV1 = UserAppPath & "\OmniScan\"


        If Not Directory.Exists(GetOmniScanApplicationDataPathV1) Then
            Try
                Directory.CreateDirectory(GetOmniScanApplicationDataPathV1)
            Catch
                GetOmniScanApplicationDataPathV1 = UserAppPath
            End Try
        End If

    End Function

    ''' <summary>
    ''' Resolves to an OmniScan subfolder of the common application directory and creates it if
    ''' needed. If creation throws, it falls back to UserAppPath; backup, restore and export all use
    ''' this path.
    ''' </summary>
    Private Function GetOmniScanApplicationDataPath() As String

        GetOmniScanApplicationDataPath = GetCommonApplicationDirectory() & "\OmniScan\"

        If Not Directory.Exists(GetOmniScanApplicationDataPath) Then
            Try
                Directory.CreateDirectory(GetOmniScanApplicationDataPath)
            Catch
                GetOmniScanApplicationDataPath = UserAppPath
            End Try
        End If

    End Function

    ''' <summary>
    ''' sFileName is cleared first, so the result is True only when the dialog returns OK with a
    ''' file name. Cancel leaves it empty and gives False.
    ''' </summary>
    Private Function GetSaveFileName(ByRef sFileName As String, ByVal sDefaultPath As String, ByVal sDefaultFileName As String) As Boolean

        Dim oSaveFileDialog As New SaveFileDialog

        sFileName = ""

        With oSaveFileDialog
            .InitialDirectory = sDefaultPath
            .AddExtension = True
            .DefaultExt = "otl"
            .Title = "OmniScan List Export"
            .FileName = sDefaultFileName
            .Filter = "OmniTrader Symbol List files (*.otl)|*.otl"
            If .ShowDialog() = DialogResult.OK Then
                sFileName = .FileName
            End If
        End With

        Return sFileName.Length > 0

    End Function

    ''' <summary>
    ''' Serializes a flat list collection under one OmniScan root. WriteEndDocument closes the root
    ''' and any other element still open.
    ''' </summary>
    Private Function CreateXMLListDefinition(ByRef sXMLListDefinition As String, ByVal oSymbolLists As CSymbolListCollection) As Boolean

        Dim oMemoryStream As New MemoryStream
        Dim oStreamReader As StreamReader
        Dim oWriter As New XmlTextWriter(oMemoryStream, Encoding.UTF8)
        Dim oSymbolList As CSymbolList

        With oWriter
            CreateXMLOmniScanNode(oWriter)

            For Each oSymbolList In oSymbolLists
                CreateXMLSymbolListNode(oWriter, oSymbolList, True, True)

            Next

            .WriteEndDocument()

        End With

        ' Flush must come before the seek and read, or buffered output would be missing from the
        ' string. The reader consumes the UTF-8 byte order mark that the writer emits.
        oWriter.Flush()

        oStreamReader = New StreamReader(oMemoryStream)

        oMemoryStream.Seek(0, SeekOrigin.Begin)
        sXMLListDefinition = oStreamReader.ReadToEnd
        ' Closing the writer also closes the memory stream, which is why this happens only after
        ' the text has been read.
        oWriter.Close()

        Return sXMLListDefinition.Length > 0

    End Function

    ''' <summary>
    ''' Same as the list overload, but writes whole folders with their nested lists.
    ''' </summary>
    Private Function CreateXMLListDefinition(ByRef sXMLListDefinition As String, ByVal oFolderColl As CSymbolListFolderCollection) As Boolean

        Dim oMemoryStream As New MemoryStream
        Dim oStreamReader As StreamReader
        Dim oWriter As New XmlTextWriter(oMemoryStream, Encoding.UTF8)
        Dim oFolder As CSymbolListFolder

        With oWriter
            CreateXMLOmniScanNode(oWriter)

            For Each oFolder In oFolderColl
                CreateXMLFolderNode(oWriter, oFolder, True, True)

            Next

            .WriteEndDocument()

        End With

        oWriter.Flush()

        oStreamReader = New StreamReader(oMemoryStream)

        oMemoryStream.Seek(0, SeekOrigin.Begin)
        sXMLListDefinition = oStreamReader.ReadToEnd
        oWriter.Close()

        Return sXMLListDefinition.Length > 0

    End Function

    ''' <summary>
    ''' Writes the XML declaration and opens the OmniScan root with a version and a US-formatted
    ''' timestamp. The root is left open for the caller's children and closed by WriteEndDocument.
    ''' </summary>
    Private Function CreateXMLOmniScanNode(ByRef oXmlWriter As XmlTextWriter) As Boolean

        Dim oMemoryStream As New MemoryStream

        Try
            With oXmlWriter
                .WriteStartDocument()
                .WriteStartElement("OmniScan")
                .WriteAttributeString("version", "1.0")
                .WriteAttributeString("lastUpdated", DateFormatToUS(Now))

            End With
            Return True

        Catch ex As Exception

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Flags are written as "-1" or "0". With bCloseNode False the Folder element stays open so the
    ''' caller can add more content. Any exception is swallowed and reported as False.
    ''' </summary>
    Private Function CreateXMLFolderNode(ByRef oXmlWriter As XmlTextWriter, oFolder As CSymbolListFolder,
                           ByVal bAddChildren As Boolean, ByVal bCloseNode As Boolean) As Boolean

        Dim oSymbolList As CSymbolList

        Try
            With oXmlWriter
                .WriteStartElement("Folder")

                ' Attributes
                ' =====================

                .WriteAttributeString("folderName", oFolder.FolderName)
                .WriteAttributeString("folderID", oFolder.FolderID)
                .WriteAttributeString("isViewable", CStr(IIf(oFolder.IsViewable, "-1", "0")))
                .WriteAttributeString("isEditable", CStr(IIf(oFolder.IsEditable, "-1", "0")))
                .WriteAttributeString("isDeletable", CStr(IIf(oFolder.IsDeletable, "-1", "0")))
                .WriteAttributeString("isAnalyzed", CStr(IIf(oFolder.IsAnalyzed, "-1", "0")))

                If bAddChildren Then
                    If oFolder.Lists.Count > 0 Then
                        For Each oSymbolList In oFolder.Lists
                            CreateXMLSymbolListNode(oXmlWriter, oSymbolList, True, True)
                        Next
                    End If
                End If

                If bCloseNode Then
                    .WriteEndElement()
                End If

            End With
            Return True

        Catch ex As Exception

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Lists nest recursively: with bAddChildren and bCloseNode both True, each child's SymbolList
    ''' element sits inside its parent's. Unlike CreateXMLFolderNode, there is no Try block here, so
    ''' exceptions reach the caller.
    ''' </summary>
    Private Sub CreateXMLSymbolListNode(ByRef oXmlWriter As XmlTextWriter, ByVal oSymbolList As CSymbolList,
                           ByVal bAddChildren As Boolean, ByVal bCloseNode As Boolean)

        Dim oChildSymbolList As CSymbolList

        With oXmlWriter
            .WriteStartElement("SymbolList")

            ' Attributes
            ' =====================
            .WriteAttributeString("listName", oSymbolList.ListName)
            .WriteAttributeString("listID", oSymbolList.ListID)
            .WriteAttributeString("count", oSymbolList.CountText)
            .WriteAttributeString("basedOn", oSymbolList.BasedOn)
            .WriteAttributeString("compression", oSymbolList.Compression.ToString())
            .WriteAttributeString("periodicity", CType(oSymbolList.Periodicity, Integer).ToString())
            .WriteAttributeString("isViewable", CStr(IIf(oSymbolList.IsViewable, "-1", "0")))
            .WriteAttributeString("isEditable", CStr(IIf(oSymbolList.IsEditable, "-1", "0")))
            .WriteAttributeString("isDeletable", CStr(IIf(oSymbolList.IsDeletable, "-1", "0")))
            .WriteAttributeString("isClonable", CStr(IIf(oSymbolList.IsClonable, "-1", "0")))
            .WriteAttributeString("isAnalyzed", CStr(IIf(oSymbolList.IsAnalyzed, "-1", "0")))
            .WriteAttributeString("isAlwaysAnalyzed", CStr(IIf(oSymbolList.IsAlwaysAnalyzed, "-1", "0")))


            ' Elements
            ' =====================

            .WriteElementString("SQLText", If(oSymbolList.IsQueryBased, oSymbolList.SQLTextBasic, "0=1"))

            ' WriteRaw inserts the script text without escaping, so it must already be well-formed
            ' XML for the document to stay valid; CreateListFromXML reads it back from the
            ' OmniScript node.
            .WriteRaw(CreateOmniScript(oSymbolList, False))

        End With

        If bAddChildren Then
            If oSymbolList.HasChildren Then
                For Each oChildSymbolList In oSymbolList.Lists
                    CreateXMLSymbolListNode(oXmlWriter, oChildSymbolList, True, True)
                Next
            End If
        End If

        If bCloseNode Then
            oXmlWriter.WriteEndElement()
        End If

    End Sub

#Region "BACKUP/RESTORE OmniScan Data"

    ''' <summary>
    ''' Only exceptions accepted by FilterNativeException are caught here; they are logged, and the
    ''' function then returns its default value, False.
    ''' </summary>
    Public Function BackupOmniScan(bManual As Boolean) As Boolean

        Dim sNativeCrash As String = String.Empty
        Try
            Return ExportAllCustomLists(bManual)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeCrash)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf &
                     "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeCrash, False)
        End Try

    End Function

    ''' <summary>
    ''' Checks for the same manual or automatic file that BackupSymbolLists writes.
    ''' </summary>
    Public Function OmniScanBackupExists(bManual As Boolean) As Boolean

        Dim sNativeCrash As String = String.Empty
        Try
            OmniScanBackupExists = File.Exists(GetOmniScanApplicationDataPath() & TIIf(bManual, BACKUP_LISTS_FILENAME_MANUAL, BACKUP_LISTS_FILENAME_AUTO))
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeCrash)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf &
                     "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeCrash, False)
        End Try

    End Function

    Public Function RestoreFromBackup(bManual As Boolean, bForce As Boolean, bSilent As Boolean, bRecalculate As Boolean, bCleanupListsFields As Boolean, bOTBackup As Boolean) As Boolean

        Dim sNativeCrash As String = String.Empty
        Try

            Dim oFolder As CSymbolListFolder
            Dim iFolder As Integer
            Dim sFilePath As String
            Dim oBatchDownload As frmBatchDownload = Nothing
            Dim asLostFields As StringCollection = Nothing

            ' bOTBackup selects a separate pair of file names in the same data folder.
            If bOTBackup Then
                sFilePath = GetOmniScanApplicationDataPath() & TIIf(bManual, OT_BACKUP_LISTS_FILENAME_MANUAL, OT_BACKUP_LISTS_FILENAME_AUTO)
            Else
                sFilePath = GetOmniScanApplicationDataPath() & TIIf(bManual, BACKUP_LISTS_FILENAME_MANUAL, BACKUP_LISTS_FILENAME_AUTO)
            End If
            If Not File.Exists(sFilePath) Then

                If Not bSilent Then ShowRestoreFailedMessage("No OmniScan backup file was found.")
                Return False

            End If

            ' The user is asked to confirm only when the restore is neither silent nor forced.
            ' Auto-test mode answers Yes, and DefaultButton2 makes No the default button.
            If Not bSilent And Not bForce Then

                Dim iBtn As MsgBoxResult

                If goGlobals.AutoTesting Or LoadStringBooleanFromIni(gsDalrizaINI, "Internal", "AutoTest", False) Then
                    iBtn = MsgBoxResult.Yes
                Else
                    iBtn = NSMsgBox("The OmniScan Restore process will revert your custom scans" & vbCrLf &
                               "and folders to the last saved backup definition." & vbCrLf & vbCrLf &
                               "Any changes made since the last backup will be lost." & vbCrLf & vbCrLf &
                               "Do you want to continue?", MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2,
                               "OmniScan Restore")
                End If

                If iBtn <> MsgBoxResult.Yes Then Return False
            End If

            goProcess.ProcessMajor = TL("Performing OmniScan restore...")
            goMouse.Busy()
            Cursor.Current = Cursors.WaitCursor

            ' The progress window exists only when not silent, so oBatchDownload stays Nothing in
            ' silent mode. The application window is disabled while it is shown and re-enabled in
            ' the Finally block.
            If Not bSilent Then
                oBatchDownload = New frmBatchDownload
                oBatchDownload.Initialize(TL("Import OmniScan Lists"), Nothing)
                oBatchDownload.ProgressFileEnabled = False
                oBatchDownload.SetCancelable(False)
                oBatchDownload.SetCancelVisible(False)
                SetParent(oBatchDownload.Handle, gnAppWindow)
                CenterWindow(oBatchDownload.Handle, gnAppWindow, True)

                oBatchDownload.Show()
                oBatchDownload.Refresh()

                If gnAppWindow.ToInt32 <> 0 Then
                    EnableWindow(gnAppWindow, False)
                End If

            End If


            Try

                ' The status and progress helpers also receive oBatchDownload when it is Nothing
                ' in silent mode.
                SetProgressOverall(oBatchDownload, 0)

                ' If CleanupListFields succeeds, the fields it reports are removed; otherwise the
                ' symbols database is compacted.
                If bCleanupListsFields Then
                    SetStatusMessage(oBatchDownload, TL("Cleaning up the database..."))
                    If CleanupListFields(asLostFields) Then
                        RemoveFields(asLostFields)
                    Else
                        CompactSymbolsDatabase(GlobalCountry, EldeLin.enuSymbolType.enuSymbolTypeStock)
                    End If
                    ' This is guarded because reading ProgressOverall on a Nothing form would
                    ' throw in silent mode.
                    If Not bSilent Then SetProgressOverall(oBatchDownload, oBatchDownload.ProgressOverall + 10)

                End If

                SetStatusMessage(oBatchDownload, TL("Backing up the existing data..."))
                ' The snapshot is taken before any deletion, so each later failure path can call
                ' RestoreBackupDBTables to return to the earlier state.
                CreateBackupDBTables()
                If Not bSilent Then SetProgressOverall(oBatchDownload, oBatchDownload.ProgressOverall + 5)

                SetStatusMessage(oBatchDownload, TL("Removing existing custom lists and folders..."))
                ' Walks backward so removals do not shift the folders still to be visited. Only
                ' folders with a numeric negative ID are deleted: "-3" is removed, while "5" or a
                ' non-numeric ID is kept.
                For iFolder = Folders.Count - 1 To 0 Step -1
                    oFolder = Folders(iFolder)
                    If IsNumeric(oFolder.FolderID) AndAlso Int32.Parse(oFolder.FolderID) < 0 Then
                        If Not DeleteFolder(oFolder, True) Then
                            RestoreBackupDBTables()
                            If bSilent Then Log("Error accessing user database..") Else ShowRestoreFailedMessage("Error accessing user database..")
                            Return False
                        End If
                    End If
                Next

                If Not bSilent Then SetProgressOverall(oBatchDownload, oBatchDownload.ProgressOverall + 5)

                SetStatusMessage(oBatchDownload, TL("Restoring the lists from the backup file..."))
                ' If the file cannot be parsed or loaded, the snapshot tables are put back before
                ' returning False.
                If Not RestoreBackupFile(sFilePath) Then
                    RestoreBackupDBTables()
                    If bSilent Then Log("Invalid OmniScan XML definition") Else ShowRestoreFailedMessage("Invalid OmniScan XML definition")
                    Return False
                End If

                SetStatusMessage(oBatchDownload, TL("Deleting the backup data..."))
                ' The snapshot is discarded only after the restore has succeeded.
                DeleteBackupDBTables()
                If Not bSilent Then SetProgressOverall(oBatchDownload, oBatchDownload.ProgressOverall + 5)


                If bRecalculate Then
                    AnalyzeAllLists(True, True, oBatchDownload)
                End If

            Finally

                ' The Finally block also runs on the early Return False paths above, so the
                ' cursor, busy state and main window are always reset.
                Cursor.Current = Cursors.Default
                goMouse.Done()

                If Not bSilent Then

                    oBatchDownload.Terminate()
                    oBatchDownload.Dispose()

                    If gnAppWindow.ToInt32 <> 0 Then
                        EnableWindow(gnAppWindow, True)
                    End If
                End If
            End Try

            Return True

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeCrash)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf &
                     "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeCrash, False)
        End Try

    End Function


    ''' <summary>
    ''' Reads the whole file, validates it through IsValidOmniScanXML, which also returns the
    ''' OmniScan node, and rebuilds the objects in restore mode. A missing file gives the default
    ''' value False.
    ''' </summary>
    Private Function RestoreBackupFile(sFilePath As String) As Boolean

        Dim xmlOmniScanNode As XmlNode = Nothing
        Dim sXMLDefinition As String = ""

        If File.Exists(sFilePath) Then

            Dim oReader As New StreamReader(sFilePath)
            sXMLDefinition = oReader.ReadToEnd
            oReader.Close()

            If Not IsValidOmniScanXML(sXMLDefinition, xmlOmniScanNode) Then
                Return False
            Else
                Dim bResult As Boolean = CreateOmniScanObjectsFromXML(xmlOmniScanNode, True)
                ' Analyzed flags are refreshed only when both a profile and its lists are loaded.
                If (goProfile IsNot Nothing AndAlso mrsProfileLists IsNot Nothing) Then
                    SetListsAnalyzedFlag()
                End If
                Return bResult
            End If

        End If

    End Function


#End Region

End Class
