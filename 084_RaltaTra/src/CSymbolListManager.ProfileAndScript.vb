Option Strict Off
Option Explicit On

Imports EldeLin.modOTError
Imports OSUtility.modDBUtils
Imports OSUtility.modUpgradeUtils
Imports OSUtility.modUtility
Imports OSUtility.modNumerics
Imports OSUtility.modRegistry
Imports OSUtility.modStringUtils
Imports OSUtility.CProfile
Imports OSUtility.COptionTag
Imports OSUtility.modXmlUtils
Imports OSUtility.modUtilityMain
Imports OSVendorUtils.modVendorUtils
Imports OSVendorUtils.CVendorData
Imports OSEditor
Imports System.Reflection.MethodInfo
Imports OSUtility.CReport
Imports ICSharpCode.SharpZipLib.Zip
Imports OSUtility.modFindProfileTypes
Imports OSIndicators.CIndicator
Imports OSVBA
Imports OSIndicators
Imports OSVBA.CompilationResults
Imports System.Windows.Forms
Imports EldeLin

Partial Public Class CSymbolListManager

#Region "Profile List Analysis Status Class"
    ' Separate access database so that population of the IsAnalyzed flag in existing profiles can be done once
    ' on login and will not accidentally cause the profile to be upgraded (CheckAndUpgradeDBStructure) uploaded to SQL
    ' This database also provides a way to store "profile specific" information for lists. Right now only the IsAnalyzed
    ' flag on lists is stored in this database.

    ' Update - It is also used to store the script for otherwise uneditable lists (ie system lists and upgraded
    ' user lists) for the current profile. This allows the script to be personalized without modifying all the default
    ' lists and creating customized versions in SQL.

    ''' <summary>
    ''' Creates the profile list table if it is missing, then keeps a recordset open on it until
    ''' CloseProfileDatabase.
    ''' </summary>
    Private Sub OpenProfileDatabase()
        ' OPEN THE USER PROFILE LISTS DATABASE FILE (IF IT EXISTS)
        Dim tdfNew As DAO.TableDef

        msSQLSymbolListTable = goGlobals.gsSymbolListTable     ' Symbol list definition table name

        ' OPEN THE PROFILE LISTS TABLE
        msProfileListTable = goGlobals.gsProfileListTable
        If Not DAOTableExists(goGlobals.gdbProfile, msProfileListTable) Then
            tdfNew = New DAO.TableDef
            tdfNew.Name = msProfileListTable
            ' ListId is stored as text up to 255 characters, the Access limit for a text field.
            DAOCreateField(tdfNew, "ListId", DAO.DataTypeEnum.dbText, MAX_ACCESS_FIELDS, False, Nothing)
            DAOCreateField(tdfNew, "IsAnalyzed", DAO.DataTypeEnum.dbBoolean, 0, True, True)
            DAOCreateField(tdfNew, "IsEnabled", DAO.DataTypeEnum.dbBoolean, 0, True, True)
            goGlobals.gdbProfile.TableDefs.Append(tdfNew)

            DAOCreateIndex(goGlobals.gdbProfile, "ListIdIndex", msProfileListTable, "ListId", True, False, True, False)
        Else
            tdfNew = goGlobals.gdbProfile.TableDefs.Item(msProfileListTable)
            ' Tables created before IsEnabled or ListIdIndex existed get them added here, so older
            ' profile files keep working.
            If Not DAOFieldExists(tdfNew, "IsEnabled") Then
                DAOCreateField(tdfNew, "IsEnabled", DAO.DataTypeEnum.dbBoolean, 0, True, True)
            End If
            If Not DAOIndexExists(tdfNew, "ListIdIndex") Then
                DAOCreateIndex(goGlobals.gdbProfile, "ListIdIndex", msProfileListTable, "ListId", True, False, True, False)
            End If
        End If
        mrsProfileLists = goGlobals.gdbProfile.OpenRecordset(msProfileListTable, DAO.RecordsetTypeEnum.dbOpenTable)
        mrsProfileLists.Index = "ListIdIndex"

        ' List "0" takes the current profile name, or an empty string when no profile is loaded.
        Dim oList As CSymbolList = FindListByID(Folders, "0")
        If Not oList Is Nothing Then
            oList.Profile = If(goProfile Is Nothing, String.Empty, goProfile.Name)
        End If
    End Sub

    ''' <summary>
    ''' Can be called more than once; later calls do nothing because the recordset is set to
    ''' Nothing.
    ''' </summary>
    Private Sub CloseProfileDatabase()
        If Not mrsProfileLists Is Nothing Then
            mrsProfileLists.Close()
            mrsProfileLists = Nothing
        End If
    End Sub

    Private Function SetProfileListAnalyzed(ByVal sListId As String, ByVal bIsAnalyzed As Boolean) As Boolean
        ' With no user database name, nothing is written and the call still reports success.
        If msUserDatabase.Length = 0 Then
            Return True
        End If

        ' Seek only works on a table-type recordset with an index chosen, so OpenProfileDatabase
        ' must have run first to open the table and select ListIdIndex.
        mrsProfileLists.Seek("=", sListId)
        If mrsProfileLists.NoMatch Then
            mrsProfileLists.AddNew()
            mrsProfileLists.Fields("ListId").Value = sListId
        Else
            ' The row is written only when the stored flag differs, so repeated calls with the
            ' same value cost no database write.
            If CBool(mrsProfileLists.Fields("IsAnalyzed").Value) <> bIsAnalyzed Then
                mrsProfileLists.Edit()
            Else
                Return True
            End If
        End If
        mrsProfileLists.Fields("IsAnalyzed").Value = bIsAnalyzed
        mrsProfileLists.Update()

        Return True
    End Function

    Private Function GetProfileListAnalyzed(ByVal sListId As String) As Boolean
        ' With no user database name, or no row for the list, the list counts as not analyzed.
        If msUserDatabase.Length = 0 Then
            Return False
        End If

        mrsProfileLists.Seek("=", sListId)
        If mrsProfileLists.NoMatch Then
            Return False
        End If

        Return CType(mrsProfileLists.Fields("IsAnalyzed").Value, Boolean)
    End Function
#End Region

#Region "Load & Save to/from Database"

#Region "OmniScript save/load functions"

    ''' <summary>
    ''' bKeepLastEdited leaves LastEdited unchanged. Returns False for OmniVest lists or when the
    ''' save throws.
    ''' </summary>
    Public Function UpdateOmniScript(oSymbolList As CSymbolList, bKeepLastEdited As Boolean) As Boolean
        ' Updates the OmniScript for the given symbol list and updates the script in the local or SQL database.
        Dim sSQL As String
        Dim sCurrTrace As String = String.Empty

        Try
            ' OmniVest lists are never written back, and the caller gets False.
            If oSymbolList.IsOmniVest Then Return False

            oSymbolList.Script = CreateOmniScript(oSymbolList, True)

            If bKeepLastEdited Then
                ' This update is being called by the dataviews after saving which
                ' defeats the purpose of the LastEdited field (to remember when the
                ' symbols were last modified.
                sSQL = String.Format("UPDATE [{0}] SET [Script] = '{1}' WHERE [ListID]={2}", msSQLSymbolListTable, SQLFixup(oSymbolList.Script), oSymbolList.ListID)
            Else
                oSymbolList.LastEdited = Now()
                ' The date goes into a #...# literal, which Access reads in US month/day order, so
                ' it is formatted that way regardless of the regional settings.
                sSQL = String.Format("UPDATE [{0}] SET [Script] = '{1}', [LastEdited] = #{2}# WHERE [ListID]={3}", msSQLSymbolListTable, SQLFixup(oSymbolList.Script), DateFormatToUS(oSymbolList.LastEdited), oSymbolList.ListID)
            End If

            Return UpdateDBWithListInfo(sSQL, oSymbolList.ListType)
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sCurrTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCurrTrace, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns True whenever no exception escapes, even when the script was empty, unreadable or
    ''' only partly loaded.
    ''' </summary>
    Public Function LoadOmniScript(sOmniScript As String, oSymbolList As CSymbolList, bIsInitializing As Boolean) As Boolean
        ' This method loads the structure of an OmniScript into an empty "oSymbolList" object.  The structure of an
        ' OmniScript is documented above the function "CreateOmniScript"...
        Dim xmlOmniScript As System.Xml.XmlDocument
        Dim xmlStartList As System.Xml.XmlElement
        Dim sTemp As String
        Dim sCurrTrace As String = String.Empty

        Try
            ' First load the script into an Xml Document object
            xmlOmniScript = New System.Xml.XmlDocument

            ' Make sure we have a script xml document to work with, settings may be set to default values and no start lists will exist if the script was empty
            If sOmniScript.Length > 0 AndAlso (sOmniScript.StartsWith("<?xml") Or sOmniScript.StartsWith("<OmniScript")) Then
                ' A parse failure is swallowed and leaves InnerXml empty, so the list keeps its
                ' current contents and the function still returns True.
                Try
                    xmlOmniScript.LoadXml(sOmniScript)
                Catch
                End Try
                If xmlOmniScript.InnerXml.Length > 0 Then

                    ' Clearing happens only after the script has parsed, so a script that fails to
                    ' load leaves the existing start lists and rules in place.
                    oSymbolList.StartLists.Clear()
                    oSymbolList.StartListsInfo.Clear()
                    oSymbolList.CriteriaRules.Clear()
                    oSymbolList.StaticSymbols.Clear()

                    ' Read the basic symbol list and script attributes from the root OmniScript node
                    Dim xmlOmniScriptNode As System.Xml.XmlNode = xmlOmniScript.SelectSingleNode("/OmniScript")
                    ' Missing attributes fall back to defaults. For example, a script with no
                    ' updateInterval or topMembers gets 300 and 50.
                    sTemp = GetXMLValue(xmlOmniScriptNode, "@updateInterval")
                    If sTemp <> vbNullString Then
                        oSymbolList.UpdateInterval = StringToIntegerUS(sTemp)
                    Else
                        oSymbolList.UpdateInterval = 300
                    End If

                    sTemp = GetXMLValue(xmlOmniScriptNode, "@updatePeriodically")
                    If sTemp <> vbNullString Then
                        oSymbolList.UpdatePeriodically = StringToIntegerUS(sTemp)
                    Else
                        ' With no saved setting, periodic updates are on only for lists based on
                        ' "T" or "M".
                        oSymbolList.UpdatePeriodically = TIIf(oSymbolList.BasedOn = "T" Or oSymbolList.BasedOn = "M", True, False)
                    End If

                    sTemp = GetXMLValue(xmlOmniScriptNode, "@sortOrder")
                    If sTemp <> vbNullString Then
                        oSymbolList.SortOrder = sTemp
                    Else
                        oSymbolList.SortOrder = "ASC"
                    End If

                    sTemp = GetXMLValue(xmlOmniScriptNode, "@topMembers")
                    If sTemp <> vbNullString Then
                        oSymbolList.TopSymbolsCount = StringToIntegerUS(sTemp)
                    Else
                        oSymbolList.TopSymbolsCount = 50
                    End If


                    ' Read start lists info
                    ' E2844 Dependent profile - Need to create the start list at runtime and add it to the start list collection
                    ' This is basically only important if the start list is opened on another user's profile, but it still will
                    ' be a valid symbol list to open.  Call the "CreateMySymbolsListFromProfile" method to add it back to the
                    ' start list collection and into the info collection.
                    For Each xmlStartList In xmlOmniScript.SelectNodes("OmniScript/StartLists/StartList[@listID]")
                        Dim sStartListID As String = GetXMLValue(xmlStartList, "@listID")
                        Dim sStartListName As String = GetXMLValue(xmlStartList, "@listName")
                        Dim sStartListProfileName As String = GetXMLValue(xmlStartList, "@profile")
                        ' E3064 Support MultiProfile when loading a list which is based on another list
                        ' Don't link to these lists until list securities are created to ensure dependent profile user is accepted to the full deep of all lists used.
                        If bIsInitializing Then
                            oSymbolList.AddStartList(sStartListID, sStartListName, sStartListProfileName)
                        Else
                            Dim oStartList As CSymbolList
                            ' A non-empty profile attribute means the start list belongs to
                            ' another profile, so it is rebuilt from that profile instead of
                            ' looked up in Folders.
                            If sStartListProfileName <> String.Empty Then
                                oStartList = CreateMySymbolsListFromProfile(sStartListID, sStartListName, sStartListProfileName)
                            Else
                                oStartList = FindListByID(Folders, sStartListID)
                            End If
                            If Not oStartList Is Nothing Then
                                oSymbolList.StartLists.AddList(oStartList)
                            End If
                        End If
                    Next xmlStartList

                    ' Read any saved criteria rules
                    LoadOmniScriptCriteriaRules(xmlOmniScript.SelectSingleNode("OmniScript/CriteriaRules"), oSymbolList, False)

                    ' Read the static symbols the user added
                    For Each xmlStaticSymbol As System.Xml.XmlElement In xmlOmniScript.SelectNodes("OmniScript/StaticSymbols/StaticSymbol[@symbol]")
                        oSymbolList.StaticSymbols.Add(GetXMLValue(xmlStaticSymbol, "@symbol"))
                    Next

                    ' Read any saved sort criteria
                    LoadOmniScriptSortCriteria(xmlOmniScript.SelectSingleNode("OmniScript/SortCriterias"), oSymbolList, False)

                    ' SET THE DEFAULT SORT PROPERTIES IF NO SORT CRITERIA WAS SAVED IN THE OMNISCRIPT...
                    If oSymbolList.FolderID <> "4" AndAlso _
                        oSymbolList.FolderID <> "1" Then
                        ' SortCriteria is not cleared above, so a sort rule already on the list is
                        ' kept when the script has none, and the defaults are then skipped.
                        If oSymbolList.SortCriteria Is Nothing Then
                            oSymbolList.SetDefaultSortProperties()
                        End If
                    End If

                End If
            End If
            xmlOmniScript = Nothing

            Return True
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sCurrTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCurrTrace, False)
        End Try
    End Function

    Public Function LoadOmniScriptCriteriaRules(xmlCriteriaRulesNode As System.Xml.XmlNode, ByRef oSymbolList As CSymbolList, bImportingList As Boolean) As Boolean
        Dim xmlCriteriaRule As System.Xml.XmlElement

        Dim sCurrTrace As String = String.Empty

        Try
            If xmlCriteriaRulesNode Is Nothing Then
                Return True
            End If
            With xmlCriteriaRulesNode
                ' Stops at the first rule that cannot be built and returns False; rules added
                ' before it stay on the list.
                For Each xmlCriteriaRule In xmlCriteriaRulesNode.SelectNodes("CriteriaRule[@type]")
                    ' Read each saved criteria rule
                    Dim oRule As CCriteriaRule
                    oRule = CreateCriteriaRuleFromXML(xmlCriteriaRule, bImportingList)
                    If Not oRule Is Nothing Then
                        oSymbolList.CriteriaRules.Add(oRule)
                    Else
                        Return False
                    End If
                Next xmlCriteriaRule
            End With
            Return True
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sCurrTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCurrTrace, False)
        End Try
    End Function

    Public Function LoadOmniScriptSortCriteria(xmlCriteriaRulesNode As System.Xml.XmlNode, ByRef oSymbolList As CSymbolList, bImportingList As Boolean) As Boolean
        Dim xmlCriteriaRule As System.Xml.XmlElement

        Dim sCurrTrace As String = String.Empty

        Try
            If xmlCriteriaRulesNode Is Nothing Then
                Return False
            End If
            With xmlCriteriaRulesNode
                ' Only the first rule with a type attribute is used. A missing SortCriterias node
                ' returns False, and LoadOmniScript ignores that result.
                For Each xmlCriteriaRule In xmlCriteriaRulesNode.SelectNodes("CriteriaRule[@type]")
                    ' Read the sort criteria rule
                    ' There should only be one rule but use a for each loop anyway.
                    Dim oRule As CCriteriaRule
                    oRule = CreateCriteriaRuleFromXML(xmlCriteriaRule, bImportingList)
                    If Not oRule Is Nothing Then
                        oSymbolList.SortCriteria = oRule
                        Return True
                    Else
                        Return False
                    End If
                Next xmlCriteriaRule
            End With
            Return True
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sCurrTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCurrTrace, False)
        End Try
    End Function

#End Region


#End Region
End Class
