' Keeps one shared library of saved criteria rules in step with three stores: a table reached
' through an ADO connection, the symbol list manager's saved rules, and the named-formula manager.
' GetInstance creates the shared instance, and LoadCriteriaLibrary must run after it. The loader
' fills the collection from the table's XML scripts, then adds a technical rule for each named
' formula not yet present. AddSavedRule, UpdateRule, RenameRule, UpdateScript and DeleteRule write
' the table for ordinary rules; technical rules skip the table and are kept in memory, in the
' symbol lists and in the formula manager. Shared handlers on the formula manager's events route
' its adds, deletes, edits, renames and description changes back into these methods. Handlers on
' the library dialog open the fundamental rule editor or raise InsertRule to the caller.
Option Strict On
Option Explicit On

Imports EldeLin
Imports EldeLin.modAppGlobals
Imports EldeLin.modMain
Imports EldeLin.modOTError
Imports EldeLin.modStringUtils
Imports OSUtility
Imports OSUtility.modDBUtils
Imports System.Runtime.InteropServices
Imports VBA = OSVBA

Public Class CCriteriaRuleLibrary
    Inherits CCriteriaRuleCollection

    ''' <summary>
    ''' Assigned only while ShowCriteriaLibrary's dialog is open. Because the field is declared
    ''' WithEvents, that assignment attaches AddFundamentalClick, InsertLibraryRuleClick and
    ''' EditFundamentalClick, and resetting it to Nothing detaches them.
    ''' </summary>
    Private WithEvents mfrmCriteriaLibrary As VBA.frmCriteriaLibrary

    ''' <summary>
    ''' Shared so that the shared handlers below receive its events. It stays Nothing until
    ''' LoadCriteriaLibrary fetches the manager's instance, so the instance methods that call it
    ''' depend on that load having run.
    ''' </summary>
    Private Shared WithEvents moNamedFormulaMgr As VBA.CNamedFormulaMgr

    ''' <summary>
    ''' The single library created by GetInstance. DeleteRule, LoadCriteriaLibrary and the shared
    ''' handlers reach the collection through this field rather than through Me.
    ''' </summary>
    Private Shared moCriteriaLibrary As CCriteriaRuleLibrary
    Private Shared mcolTechnicalBlocks As SortedList
    ''' <summary>
    ''' Built on first use by the DBCriteriaLibrary property and reused after that.
    ''' </summary>
    Private Shared moDBCriteriaLibrary As CADOConnection   'Only needed for importing from old OS 3.x version
    ''' <summary>
    ''' Table name put into every SQL statement in this class. It appears inside square brackets
    ''' everywhere except the SELECT in LoadCriteriaLibrary.
    ''' </summary>
    Private Shared msSQLCriteriaLibraryTable As String = "CriteriaLibrary"

    ''' <summary>
    ''' Raised after UpdateRule, RenameRule and DeleteRule finish, so listeners can redraw their
    ''' rule list.
    ''' </summary>
    Public Event RefreshCurrentList()
    ''' <summary>
    ''' Raised by InsertLibraryRuleClick with the matched rule and the dialog's bText flag. The flag
    ''' tells listeners whether to insert the rule's text or the rule object.
    ''' </summary>
    Public Event InsertRule(ByVal oCriteriaRule As CCriteriaRule, ByVal bText As Boolean)

    ''' <summary>
    ''' Protected, so code outside the class hierarchy gets the library through GetInstance instead
    ''' of building a second one.
    ''' </summary>
    Protected Sub New()
        'default
    End Sub
#Region "public interface"


    ''' <summary>
    ''' Only drops the shared reference. The next GetInstance call builds a new, empty library,
    ''' which LoadCriteriaLibrary has to fill again.
    ''' </summary>
    Public Sub Dispose()
        Dim sProcName As String = ""

        Try
            moCriteriaLibrary = Nothing

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            ' Reached only when FilterNativeException accepts the exception; it is then logged
            ' with its stack trace and sProcName appended. Most methods here end this way, and a
            ' function whose exception is caught returns its default value, False or Nothing.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Sub

    Private Shared ReadOnly Property DBCriteriaLibrary() As CADOConnection
        Get
            ' The connection is created once and then cached. Its data source is the file goDBCD
            ' reports for US stock symbols.
            If moDBCriteriaLibrary Is Nothing Then
                Dim sPath As String = goDBCD.GetSymbolsDatabaseName("US", enuSymbolType.enuSymbolTypeStock)
                ' Uses the Jet OLEDB 4.0 provider with Mode=Share Deny None, which places no
                ' sharing lock on the file for other connections.
                moDBCriteriaLibrary = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";" & _
                                                         "Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sPath)
            End If
            Return moDBCriteriaLibrary
        End Get
    End Property

    ''' <summary>
    ''' Lazy creation: the first call builds the instance and later calls return the same one until
    ''' Dispose clears it. The instance starts empty, and LoadCriteriaLibrary fills it.
    ''' </summary>
    Public Shared Function GetInstance() As CCriteriaRuleLibrary
        Dim sProcName As String = ""

        Try
            If moCriteriaLibrary Is Nothing Then
                moCriteriaLibrary = New CCriteriaRuleLibrary
            End If

            GetInstance = moCriteriaLibrary

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Function

    ''' <summary>
    ''' Convenience overload that uses the rule's own RuleText as the named-formula text. CloneRule
    ''' calls the three-argument form instead, to pass the source rule's text.
    ''' </summary>
    Public Function AddSavedRule(ByVal sRuleName As String, _
                             ByVal oCriteriaRule As CCriteriaRule) As Boolean
        Dim sProcName As String = ""

        Try
            AddSavedRule = AddSavedRule(sRuleName, oCriteriaRule, oCriteriaRule.RuleText)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Function

    ''' <summary>
    ''' Saves a rule under sRuleName in up to three places, in this order: a table row for
    ''' non-technical rules, the named-formula manager if the name is free there, and finally this
    ''' collection. Name is set first, so the row and the formula both carry sRuleName.
    ''' </summary>
    Public Function AddSavedRule(ByVal sRuleName As String, _
                            ByVal oCriteriaRule As CCriteriaRule, _
                            ByVal sFormulaText As String) As Boolean
        Dim sProcName As String = ""

        Try
            Dim sSQL As String = ""
            Dim oNamedFormula As VBA.CNamedFormula

            oCriteriaRule.Name = sRuleName
            'Only save the Ruletext if it is not Technical
            If oCriteriaRule.IsTechnicalRule = False Then
                ' The name and script pass through SQLFixup before going between quotes. The date
                ' is formatted by DateFormatToUS and goes between # signs as a Jet date literal.
                sSQL = String.Format("INSERT INTO [{0}] " & _
                                     "([RuleName],[Script],[IsEditable],[IsViewable],[IsDeletable],[TotalCount],[LastEdited]) " & _
                                     "VALUES ('{1}','{2}',{3},{4},{5},{6},#{7}#)",
                                     msSQLCriteriaLibraryTable, _
                                     SQLFixup(oCriteriaRule.Name), _
                                     SQLFixup(oCriteriaRule.Script), _
                                     oCriteriaRule.IsEditable, _
                                     oCriteriaRule.IsViewable, _
                                     oCriteriaRule.IsDeletable, _
                                     oCriteriaRule.SymbolCount, _
                                     DateFormatToUS(Now))

                ' A failed insert clears the Name assigned above and returns before the formula
                ' manager or the collection is touched.
                If goSymbolListManager.UpdateDBWithListInfo(sSQL, ILanraFenList.enuListType.enuCustomList) = False Then
                    oCriteriaRule.Name = ""
                    Return False
                End If
            End If

            With oCriteriaRule
                'If the FormulaName Is a key in the Library name-value pair tree then it has already been added
                oNamedFormula = New OSVBA.CNamedFormula("", .Name, sFormulaText, .Description, "")
                oNamedFormula.IsEditable = .IsEditable : oNamedFormula.IsDeletable = .IsDeletable : oNamedFormula.IsClonable = .IsClonable : oNamedFormula.IsTechnical = .IsTechnicalRule
                ' If a formula with the same name already exists, it is kept as it is; the rule is
                ' still added to the collection below.
                If moNamedFormulaMgr.NameExists(.Name) = False Then
                    moNamedFormulaMgr.AddNamedFormula(enumVBAScriptType.enuNamedFormulas, oNamedFormula)
                End If
            End With

            Add(oCriteriaRule)
            Return True

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Function

    ''' <summary>
    ''' Stores sDescription on the rule by exact name. For non-technical rules it then writes the
    ''' rule's current Script and edit date to the table row. After that, it passes the description
    ''' to the symbol list manager and the named-formula manager.
    ''' </summary>
    Public Function UpdateScript(ByVal sRuleName As String, _
                                 ByVal sDescription As String) As Boolean
        Dim sProcName As String = ""

        Try
            Dim sSQL As String = ""
            Dim oCriteriaRule As CCriteriaRule

            ' Exact-name lookup, so the rule must already be in the collection under exactly this
            ' name.
            oCriteriaRule = FindRuleByName(sRuleName)
            oCriteriaRule.Description = sDescription
            If oCriteriaRule.IsTechnicalRule = False Then
                sSQL = String.Format("UPDATE [{0}] " & _
                                     "SET [Script]='{1}',[LastEdited]=#{2}# " & _
                                     "WHERE [RuleName]='{3}'",
                                     msSQLCriteriaLibraryTable, _
                                     SQLFixup(oCriteriaRule.Script), _
                                     DateFormatToUS(Now), _
                                     SQLFixup(sRuleName))
                ' A failed update returns False after the in-memory description has already
                ' changed.
                If goSymbolListManager.UpdateDBWithListInfo(sSQL, ILanraFenList.enuListType.enuCustomList) = False Then
                    Return False
                End If
            End If

            'Now update it in the symbol list manager as well, mark as dirty for later save
            goSymbolListManager.UpdateSavedCriteriaRuleDescription(sRuleName, sDescription)

            ' Runs for technical rules too, since only the table write above is limited to
            ' non-technical ones.
            moNamedFormulaMgr.EditNamedFormula(sRuleName, oCriteriaRule.RuleText, oCriteriaRule.Symbol, oCriteriaRule.Description, enumVBAScriptType.enuNamedFormulas)
            Return True

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Function

    ''' <summary>
    ''' Replaces the stored rule named sOldName with the contents of oNewCriteriaRule, keeping the
    ''' same object in the collection. CopyTo writes into the existing rule, so other references to
    ''' that object see the change.
    ''' </summary>
    Public Function UpdateRule(ByVal sOldName As String, _
                               ByVal oNewCriteriaRule As CCriteriaRule) As Boolean
        Dim sProcName As String = ""

        Try
            Dim sSQL As String = ""
            Dim oCriteriaRule As CCriteriaRule

            oCriteriaRule = FindRuleByName(sOldName)
            oNewCriteriaRule.CopyTo(oCriteriaRule, True)
            If oNewCriteriaRule.IsTechnicalRule = False Then
                ' The row is matched by the old name and can be renamed to the copied Name in the
                ' same statement. The three flags are written as -1 and 0, the Jet values for true
                ' and false.
                sSQL = String.Format("UPDATE [{0}] " & _
                                     "SET [RuleName]='{1}',[Script]='{2}',[IsEditable]={3},[IsViewable]={4},[IsDeletable]={5},[TotalCount]={6},[LastEdited]=#{7}# " & _
                                     "WHERE [RuleName]='{8}'",
                                     msSQLCriteriaLibraryTable, _
                                     SQLFixup(oCriteriaRule.Name), _
                                     SQLFixup(oCriteriaRule.Script), _
                                     IIf(oCriteriaRule.IsEditable = True, -1, 0), _
                                     IIf(oCriteriaRule.IsViewable = True, -1, 0), _
                                     IIf(oCriteriaRule.IsDeletable = True, -1, 0), _
                                     oCriteriaRule.SymbolCount, _
                                     DateFormatToUS(Now), _
                                     SQLFixup(sOldName))
                ' On failure the copy has already been applied to the in-memory rule. Its Name is
                ' then cleared, and False is returned before the symbol lists are updated.
                If goSymbolListManager.UpdateDBWithListInfo(sSQL, ILanraFenList.enuListType.enuCustomList) = False Then
                    oCriteriaRule.Name = ""
                    Return False
                End If
            End If

            ' The busy cursor surrounds the symbol list update, which is given the old name
            ' together with the updated rule object.
            goMouse.Busy()
            goSymbolListManager.UpdateSavedCriteriaRule(sOldName, oCriteriaRule)
            goMouse.Done()

            ' Technical rules skip the formula edit. NamedFormulaEdited, which passes only
            ' technical rules to this method, is itself a reaction to an edit made in the formula
            ' manager.
            If oCriteriaRule.IsTechnicalRule = False Then
                'Update the named formula if changed
                moNamedFormulaMgr.EditNamedFormula(sOldName, oCriteriaRule.RuleText, oCriteriaRule.Symbol, oCriteriaRule.Description, enumVBAScriptType.enuNamedFormulas)
            End If

            RaiseEvent RefreshCurrentList()
            Return True

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Function

    ''' <summary>
    ''' sNewName is ByRef so the caller learns the generated name. It is set even when the save
    ''' below fails.
    ''' </summary>
    Public Function CloneRule(ByRef sNewName As String, ByVal oOrigCriteriaRule As CCriteriaRule) As Boolean
        Dim sProcName As String = ""

        Try
            Dim oNewCriteriaRule As New CCriteriaRule("")

            ' Free name derived from the source name. For example, cloning "Trend" when "Trend"
            ' and "Trend2" exist gives "Trend3".
            sNewName = FindNewRuleName(oOrigCriteriaRule.Name, False)

            oOrigCriteriaRule.CopyTo(oNewCriteriaRule, True)
            'Important since the CopyTo has triggered the Add Fundamental events and nevels out the formulatype and formula
            If oNewCriteriaRule.IsTechnicalRule Then
                oNewCriteriaRule.RuleText = oOrigCriteriaRule.RuleText
            End If
            ' The source's RuleText is passed explicitly, so the named formula gets the original
            ' text whatever CopyTo left on the copy.
            If AddSavedRule(sNewName, oNewCriteriaRule, oOrigCriteriaRule.RuleText) Then
                Return True
            End If
            Return False

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Function

    ''' <summary>
    ''' Order of steps: symbol lists first, then the in-memory name, then the table row matched by
    ''' the old name, then the named-formula manager, and finally RefreshCurrentList.
    ''' </summary>
    Public Function RenameRule(ByVal sOldName As String, ByVal sNewName As String) As Boolean
        Dim sProcName As String = ""

        Try
            Dim sSQL As String
            Dim oCriteriaRule As CCriteriaRule

            oCriteriaRule = FindRuleByName(sOldName)
            'Must do the Rename in SymbolList manager so the name is renamed on disk in the symbol lists (CSOB files)
            goSymbolListManager.RenameSavedCriteriaRule(sOldName, sNewName)
            ' A technical rule also has its RuleText sent through
            ' UpdateSavedCriteriaRuleDescription under the new name, after the rename above.
            If oCriteriaRule.IsTechnicalRule Then
                goSymbolListManager.UpdateSavedCriteriaRuleDescription(sNewName, oCriteriaRule.RuleText)
            End If

            'Update the retucleZone saved Criterialib object
            oCriteriaRule.Name = sNewName

            If oCriteriaRule.IsTechnicalRule = False Then
                sSQL = String.Format("UPDATE [{0}] " & _
                                     "SET [RuleName]='{1}', [Script]='{2}', [LastEdited]=#{3}# " & _
                                     "WHERE [RuleName]='{4}'",
                                     msSQLCriteriaLibraryTable,
                                     SQLFixup(sNewName),
                                     SQLFixup(oCriteriaRule.Script),
                                     DateFormatToUS(Now),
                                     SQLFixup(sOldName))
                ' A False return here comes after the symbol lists and the in-memory rule already
                ' carry sNewName.
                If goSymbolListManager.UpdateDBWithListInfo(sSQL, ILanraFenList.enuListType.enuCustomList) = False Then
                    Return False
                End If
            End If

            ' Runs for technical and non-technical rules alike.
            moNamedFormulaMgr.RenameNamedFormula(sOldName, sNewName, enumVBAScriptType.enuNamedFormulas)

            RaiseEvent RefreshCurrentList()
            Return True

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Function

    ''' <summary>
    ''' Passes an empty rule text, so the two-argument overload skips its technical-formula step.
    ''' </summary>
    Public Function DeleteRule(ByVal sRuleName As String) As Boolean
        Dim sProcName As String = ""

        Try
            DeleteRule = DeleteRule(sRuleName, "")

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Function

    ''' <summary>
    ''' sRuleText is used only for technical rules. When it is non-empty, it is written to the
    ''' symbol lists as that rule's formula before RenameSavedCriteriaRule is called with an empty
    ''' new name.
    ''' </summary>
    Public Function DeleteRule(ByVal sRuleName As String, ByVal sRuleText As String) As Boolean
        Dim sProcName As String = ""

        Try
            Dim sSQL As String
            Dim oCriteriaRule As CCriteriaRule

            oCriteriaRule = FindRuleByName(sRuleName)
            ' An unknown name skips the symbol list, collection and table steps. It still reaches
            ' the formula deletion and refresh below, and the method returns True.
            If oCriteriaRule Is Nothing = False Then
                If oCriteriaRule.IsTechnicalRule AndAlso sRuleText.Length > 0 Then
                    goSymbolListManager.UpdateSavedCriteriaRuleFormula(sRuleName, sRuleText)
                End If
                goSymbolListManager.RenameSavedCriteriaRule(sRuleName, "")
                moCriteriaLibrary.Remove(oCriteriaRule)
                If oCriteriaRule.IsTechnicalRule = False Then
                    sSQL = String.Format("DELETE FROM [{0}] WHERE [RuleName]='{1}'", msSQLCriteriaLibraryTable, SQLFixup(sRuleName))
                    ' A failed delete returns False after the rule has already left the collection
                    ' and the symbol list calls have run.
                    If goSymbolListManager.UpdateDBWithListInfo(sSQL, ILanraFenList.enuListType.enuCustomList) = False Then
                        Return False
                    End If
                End If
            End If

            moNamedFormulaMgr.DeleteNamedFormula(sRuleName)
            RaiseEvent RefreshCurrentList()
            Return True

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Function

    ''' <summary>
    ''' Shared loader that rebuilds the library from a connection the caller supplies. GetInstance
    ''' must have run first, because moCriteriaLibrary is cleared and filled here. Returns False,
    ''' changing nothing, when the table is missing.
    ''' </summary>
    Public Shared Function LoadCriteriaLibrary(ByRef oDBCriteriaLibrary As CADOConnection) As Boolean
        Dim sProcName As String = ""

        Try
            Dim oDataReader As Common.DbDataReader
            Dim oCriteriaRule As CCriteriaRule
            Dim oNamedFormula As VBA.CNamedFormula
            Dim sXML As String
            Dim oDoc As New Xml.XmlDocument
            Dim i As Integer

            If Not oDBCriteriaLibrary.TableExists(msSQLCriteriaLibraryTable) Then
                Log("LoadCriterialibrary", "{0}: Table does not exists. Upgrade to OmniScan with dbu files.", msSQLCriteriaLibraryTable)
                Return False
            End If

            ' The formula manager is fetched once and kept in the shared WithEvents field, which
            ' attaches the shared handlers below. Initialize is called on every load.
            If moNamedFormulaMgr Is Nothing Then
                moNamedFormulaMgr = VBA.CNamedFormulaMgr.GetInstance()
            End If
            moNamedFormulaMgr.Initialize(enumVBAScriptType.enuNamedFormulas)

            ' Existing rules are discarded, so a second load does not add duplicates.
            moCriteriaLibrary.Clear()
            Dim sSQL As String = String.Format("SELECT * FROM {0}", msSQLCriteriaLibraryTable)
            oDataReader = oDBCriteriaLibrary.GetDataReader(sSQL)

            While oDataReader.Read = True
                sXML = Convert.ToString(oDataReader("Script"))
                ' Rows with an empty Script are skipped. The Script column holds the rule as XML,
                ' which the symbol list manager turns into a rule object.
                If sXML.Length > 0 Then
                    ' Any failure while parsing or adding one row is swallowed by the inner Catch,
                    ' so the load goes on with the next row.
                    Try
                        oDoc.LoadXml(sXML)
                        oCriteriaRule = goSymbolListManager.CreateCriteriaRuleFromXML(oDoc.DocumentElement, False)
                        ' Only non-technical rules are taken from the table. Their three
                        ' permission flags come from the table columns, replacing what the XML
                        ' produced.
                        If oCriteriaRule Is Nothing = False AndAlso oCriteriaRule.IsTechnicalRule = False Then
                            oCriteriaRule.IsEditable = Convert.ToBoolean(oDataReader("IsEditable"))
                            oCriteriaRule.IsDeletable = Convert.ToBoolean(oDataReader("IsDeletable"))
                            oCriteriaRule.IsViewable = Convert.ToBoolean(oDataReader("IsViewable"))
                            moCriteriaLibrary.Add(oCriteriaRule)
                            Dim sNewName As String

                            ' The rule is added before the name check so that RenameRule can find
                            ' it. RenameRule then updates the symbol lists, the table row and the
                            ' formula manager for the new name.
                            If moCriteriaLibrary.NameFixupNeeded(oCriteriaRule.Name, sNewName) Then
                                moCriteriaLibrary.RenameRule(oCriteriaRule.Name, sNewName)
                                oCriteriaRule.Name = sNewName
                            End If

                            With oCriteriaRule
                                'If the FormulaName is a key in the Library name-value pair tree then it has already been added
                                oNamedFormula = New VBA.CNamedFormula("", .Name, .RuleText, .Description, "")
                                oNamedFormula.IsEditable = .IsEditable : oNamedFormula.IsDeletable = .IsDeletable : oNamedFormula.IsClonable = .IsClonable : oNamedFormula.IsTechnical = .IsTechnicalRule
                                ' Same registration as in AddSavedRule, but using the rule's own
                                ' RuleText.
                                If moNamedFormulaMgr.NameExists(.Name) = False Then
                                    moNamedFormulaMgr.AddNamedFormula(enumVBAScriptType.enuNamedFormulas, oNamedFormula)
                                End If
                            End With
                        End If
                    Catch
                        'Ignore
                    End Try
                End If
            End While

            'Now Load the Fundamentals from the Software default
            For i = 0 To moNamedFormulaMgr.NamedFormulaCollection.Count - 1
                ' Second pass over the formula manager's collection. Each named formula whose name
                ' no rule has yet becomes a technical rule built by AddRule_TechnicalFormula from
                ' its text. The new rule takes the formula's name, description and delete/edit
                ' flags.
                oNamedFormula = CType(moNamedFormulaMgr.NamedFormulaCollection.GetByIndex(i), VBA.CNamedFormula)
                If moCriteriaLibrary.RuleNameExists(oNamedFormula.FormulaName) = False Then
                    oCriteriaRule = moCriteriaLibrary.AddRule_TechnicalFormula(oNamedFormula.FormulaText)
                    oCriteriaRule.Name = oNamedFormula.FormulaName
                    oCriteriaRule.Description = oNamedFormula.Description
                    oCriteriaRule.IsDeletable = oNamedFormula.IsDeletable
                    oCriteriaRule.IsEditable = oNamedFormula.IsEditable
                End If
            Next

            oDataReader.Close()
            Return True

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Function

    ''' <summary>
    ''' Builds a fresh SortedList on every call, keyed by rule name, holding one building block per
    ''' technical rule. When two technical rules share a name, the first one met in the collection
    ''' is kept.
    ''' </summary>
    Public Function GetTechnicalBlocks() As SortedList
        Dim sProcName As String = ""

        Try
            Dim oCriteriaRule As CCriteriaRule
            Dim oBuildingBlock As VBA.CFormulaBuildingBlock
            Dim colTechnicalBlocks As New SortedList

            For Each oCriteriaRule In moCriteriaLibrary
                If oCriteriaRule.IsTechnicalRule Then
                    ' The rule name and RuleText are each passed twice; the remaining arguments
                    ' are the same for every block.
                    oBuildingBlock = New VBA.CFormulaBuildingBlock("Criteria Library", oCriteriaRule.Name, oCriteriaRule.Name, oCriteriaRule.RuleText, oCriteriaRule.RuleText, Editor.CProperty.enuLongsShorts.Longs, "", "", False, "", Reflection.MemberTypes.Method)
                    If colTechnicalBlocks.Contains(oCriteriaRule.Name) = False Then
                        colTechnicalBlocks.Add(oCriteriaRule.Name, oBuildingBlock)
                    End If
                End If
            Next
            GetTechnicalBlocks = colTechnicalBlocks

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Function

    ''' <summary>
    ''' Tolerant lookup: a rule matches when its name equals sNewName ignoring case, or when the two
    ''' names are equal ignoring case after SQLFixup. The first match in collection order wins, and
    ''' Nothing means no match.
    ''' </summary>
    Public Function GetRuleByName(ByVal sNewName As String) As CCriteriaRule
        Dim sProcName As String = ""

        Try
            Dim oCriteriaRule As CCriteriaRule
            ' The search name is fixed up once, outside the loop; each rule's name is fixed up per
            ' comparison.
            Dim sFixupName As String = SQLFixup(sNewName)

            For Each oCriteriaRule In moCriteriaLibrary
                If String.Compare(oCriteriaRule.Name, sNewName, True) = 0 OrElse _
                    String.Compare(SQLFixup(oCriteriaRule.Name), sFixupName, True) = 0 Then
                    Return oCriteriaRule
                End If
            Next
            Return Nothing

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Function

    ''' <summary>
    ''' Modal: ShowDialog blocks until the dialog closes. The WithEvents field is set only for that
    ''' span, so the dialog's button events reach this instance's handlers only while it is open.
    ''' </summary>
    Public Sub ShowCriteriaLibrary()
        Dim sProcName As String = ""

        Try
            mfrmCriteriaLibrary = New VBA.frmCriteriaLibrary
            mfrmCriteriaLibrary.Initialize(False, enumVBAScriptType.enuNamedFormulas, True)

            mfrmCriteriaLibrary.ShowDialog()
            mfrmCriteriaLibrary = Nothing

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Sub

    ''' <summary>
    ''' Uses the plain = comparison on the name, without the case-insensitive or SQLFixup matching
    ''' of RuleNameExists and GetRuleByName. A name those methods accept can therefore still give
    ''' Nothing here.
    ''' </summary>
    Public Function FindRuleByName(ByVal sRuleName As String) As CCriteriaRule
        Dim sProcName As String = ""

        Try
            Dim oCriteriaRule As CCriteriaRule
            For Each oCriteriaRule In moCriteriaLibrary
                If oCriteriaRule.Name = sRuleName Then
                    Return oCriteriaRule
                End If
            Next
            Return Nothing

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns sDefaultName unchanged if it is free. The counter starts at 1 and is raised before
    ''' use, so the first suffix tried is 2: with "Rule" taken the result is "Rule2", and with
    ''' "Rule2" also taken it is "Rule3".
    ''' </summary>
    Public Function FindNewRuleName(ByVal sDefaultName As String, ByVal bForCopy As Boolean) As String
        Dim sProcName As String = ""

        Try
            Dim iCount As Integer = 1
            Dim sRuleName As String = sDefaultName
            Dim sFormat As String = "{0}{1}"

            While RuleNameExists(sRuleName)
                iCount += 1
                sRuleName = String.Format(sFormat, sDefaultName, iCount)
            End While

            Return sRuleName

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Function

    ''' <summary>
    ''' A candidate counts as taken if it equals an existing name ignoring case, or if the two are
    ''' equal ignoring case after SQLFixup. Names that differ only in case therefore collide.
    ''' </summary>
    Public Function RuleNameExists(ByVal sNewName As String) As Boolean
        Dim sProcName As String = ""

        Try
            Dim oCriteriaRule As CCriteriaRule

            For Each oCriteriaRule In moCriteriaLibrary
                If String.Compare(oCriteriaRule.Name, sNewName, True) = 0 OrElse _
                    String.Compare(SQLFixup(oCriteriaRule.Name), SQLFixup(sNewName), True) = 0 Then
                    Return True
                End If
            Next
            Return False

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Function
#End Region

#Region "Private Functions"

    ''' <summary>
    ''' sNewName is left untouched when False is returned; LoadCriteriaLibrary renames the rule only
    ''' when True comes back.
    ''' </summary>
    Private Function NameFixupNeeded(ByVal sCurrentName As String, ByRef sNewName As String) As Boolean
        ' Names the manager already accepts are left as they are. Otherwise sNewName drops every
        ' character that is not a letter or digit, e.g. "My Rule-1" gives "MyRule1", and where that
        ' is still not valid ("1% Up" gives "1Up") it is the next free "NewCriteria" name.
        If moNamedFormulaMgr.IsValidName(sCurrentName) Then
            Return False
        End If

        sNewName = System.Text.RegularExpressions.Regex.Replace(sCurrentName, "[^A-Za-z0-9]", "")
        If Not moNamedFormulaMgr.IsValidName(sNewName) Then
            ' Follows FindNewRuleName's numbering, so if "NewCriteria" is already taken the result
            ' is "NewCriteria2".
            sNewName = FindNewRuleName("NewCriteria", False)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Builds a technical-formula rule from a named formula. The constructor gets the name with
    ''' "()" appended, so "Momentum" gives "Momentum()", and the name, description and delete/edit
    ''' flags are copied. A non-technical formula yields Nothing, which both callers check for.
    ''' </summary>
    Private Shared Function CreateRuleFromNamedFormula(ByVal oNamedFormula As VBA.CNamedFormula) As CCriteriaRule
        With oNamedFormula
            If oNamedFormula.IsTechnical = True Then
                CreateRuleFromNamedFormula = New CCriteriaRule(.FormulaName & "()")
                CreateRuleFromNamedFormula.CriteriaRuleType = enuCriteriaRuleType.enuTechnicalFormula
                CreateRuleFromNamedFormula.Name = .FormulaName
                CreateRuleFromNamedFormula.Description = .Description
                CreateRuleFromNamedFormula.IsDeletable = .IsDeletable
                CreateRuleFromNamedFormula.IsEditable = .IsEditable
            End If
        End With
    End Function
#End Region

#Region "Event Handlers"


    ''' <summary>
    ''' Opens the fundamental rule editor modally on a new, empty rule. Afterwards it asks the
    ''' library dialog to refresh its fundamental formulas under the name the editor's
    ''' CurrentCriteriaRule ends up with.
    ''' </summary>
    Private Sub AddFundamentalClick(ByVal sender As Object, ByVal e As EventArgs) Handles mfrmCriteriaLibrary.AddFundamentalClick
        Dim sProcName As String = ""

        Try
            Dim oFundamental As frmFundamentalRuleEditor
            oFundamental = New frmFundamentalRuleEditor
            Dim oRule As New CCriteriaRule("")

            If oRule Is Nothing = False Then
                oFundamental.Initialize(oRule, True)
            End If
            oFundamental.ShowDialog()

            mfrmCriteriaLibrary.UpdateFundamentalFormulas(oFundamental.CurrentCriteriaRule.Name)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, True)
        End Try
    End Sub

    ''' <param name="bText">
    ''' If true then the text should be inserted. If False the object should be inserted.
    ''' </param>
    Private Sub InsertLibraryRuleClick(ByVal sender As Object, ByVal e As OSVBA.NamedFormulaEventArgs, ByVal bText As Boolean) Handles mfrmCriteriaLibrary.InsertButtonClick
        Dim sProcName As String = ""

        Try
            Dim oCriteriaRule As CCriteriaRule
            ' Uses GetRuleByName's case-insensitive, SQLFixup-tolerant match. When nothing
            ' matches, no event is raised.
            oCriteriaRule = GetRuleByName(e.NamedFormula.FormulaName)
            If oCriteriaRule Is Nothing = False Then
                RaiseEvent InsertRule(oCriteriaRule, bText)
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, True)
        End Try
    End Sub

    ''' <summary>
    ''' Looks the rule up with GetRuleByName. If no rule matches, Initialize is skipped but the
    ''' editor is still shown. The library dialog is then refreshed under the original sRuleName.
    ''' </summary>
    Private Sub EditFundamentalClick(ByVal sRuleName As String) Handles mfrmCriteriaLibrary.EditFundamentalClick
        Dim sProcName As String = ""

        Try
            Dim oFundamental As frmFundamentalRuleEditor
            oFundamental = New frmFundamentalRuleEditor
            Dim oRule As CCriteriaRule = moCriteriaLibrary.GetRuleByName(sRuleName)

            If oRule Is Nothing = False Then
                oFundamental.Initialize(oRule, True)
            End If
            oFundamental.ShowDialog()
            mfrmCriteriaLibrary.UpdateFundamentalFormulas(sRuleName)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, True)
        End Try
    End Sub

    ''' <summary>
    ''' These shared handlers mirror formula manager changes into the library. Each of the others
    ''' acts only when the library already holds the formula's name; this one acts only when it does
    ''' not, and only for technical formulas.
    ''' </summary>
    Private Shared Sub NamedFormulaAdded(ByVal sender As Object, ByVal e As OSVBA.NamedFormulaEventArgs) Handles moNamedFormulaMgr.NamedFormulaAdded
        Dim sProcName As String = ""

        Try
            Dim oRule As CCriteriaRule

            'If the FormulaName is a key in the Library name-value pair tree then it has already been added
            If e.NamedFormula.IsTechnical = True AndAlso moCriteriaLibrary.RuleNameExists(e.NamedFormula.FormulaName) = False Then
                oRule = CreateRuleFromNamedFormula(e.NamedFormula)
                If oRule Is Nothing = False Then
                    moCriteriaLibrary.Add(oRule)
                End If
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, True)
        End Try
    End Sub

    ''' <summary>
    ''' The formula text is passed along, so DeleteRule stores it in the symbol lists for a
    ''' technical rule before removing the rule.
    ''' </summary>
    Private Shared Sub NamedFormulaDeleted(ByVal sender As Object, ByVal e As OSVBA.NamedFormulaEventArgs) Handles moNamedFormulaMgr.NamedFormulaDeleted
        Dim sProcName As String = ""

        Try
            If moCriteriaLibrary.FindRuleByName(e.NamedFormula.FormulaName) Is Nothing = False Then
                moCriteriaLibrary.DeleteRule(e.NamedFormula.FormulaName, e.NamedFormula.FormulaText)
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, True)
        End Try
    End Sub

    ''' <summary>
    ''' A description change becomes an UpdateScript call, which stores the description and, for a
    ''' non-technical rule, rewrites its table row.
    ''' </summary>
    Private Shared Sub NamedFormulaDescChange(ByVal sender As Object, ByVal e As OSVBA.NamedFormulaEventArgs) Handles moNamedFormulaMgr.NamedFormulaDescChange
        Dim sProcName As String = ""

        Try
            If moCriteriaLibrary.FindRuleByName(e.NamedFormula.FormulaName) Is Nothing = False Then
                moCriteriaLibrary.UpdateScript(e.NamedFormula.FormulaName, e.NamedFormula.Description)
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, True)
        End Try
    End Sub

    ''' <summary>
    ''' Only technical formulas are mirrored. A fresh rule is built from the formula and copied onto
    ''' the existing one by UpdateRule under the same name.
    ''' </summary>
    Private Shared Sub NamedFormulaEdited(ByVal sender As Object, ByVal e As OSVBA.NamedFormulaEventArgs) Handles moNamedFormulaMgr.NamedFormulaEdited
        Dim sProcName As String = ""

        Try
            Dim oRule As CCriteriaRule
            If moCriteriaLibrary.FindRuleByName(e.NamedFormula.FormulaName) Is Nothing = False _
                AndAlso e.NamedFormula.IsTechnical = True Then
                oRule = CreateRuleFromNamedFormula(e.NamedFormula)
                If oRule Is Nothing = False Then
                    moCriteriaLibrary.UpdateRule(e.NamedFormula.FormulaName, oRule)
                End If
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, True)
        End Try
    End Sub

    ''' <summary>
    ''' The rule is found by e.OldName and renamed to the formula's current FormulaName through
    ''' RenameRule.
    ''' </summary>
    Private Shared Sub NamedFormulaRenamed(ByVal sender As Object, ByVal e As OSVBA.NamedFormulaEventArgs) Handles moNamedFormulaMgr.NamedFormulaRenamed
        Dim sProcName As String = ""

        Try
            If moCriteriaLibrary.FindRuleByName(e.OldName) Is Nothing = False Then
                moCriteriaLibrary.RenameRule(e.OldName, e.NamedFormula.FormulaName)
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, True)
        End Try
    End Sub
#End Region

End Class
