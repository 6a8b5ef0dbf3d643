' These helpers keep SQL copies of the symbol list and folder tables, so the live tables can be
' saved and later put back. They also rebuild a set of distinct criteria-rule timeframes from
' every list and wrap DAO field, table and index operations. A backup drops any old copies and
' then copies both live tables. A restore empties the live tables, reinserts the rows from the
' copies and drops the copies, so it depends on CreateBackupDBTables having run first. Other
' helpers move old application data into the current folder and pass progress to a download form,
' which may be absent.
Option Strict On
Option Explicit On

Imports EldeLin
Imports OSUtility

Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Collections.Generic

Imports OSUtility.modFileUtils

Partial Public Class CSymbolListManager

#Region "Declarations"

	' a collection of used Criteria Rules Timeframes

#End Region


	''' <summary>
	''' back up the lists in sql
	''' </summary>
	''' <remarks></remarks>
	Private Sub CreateBackupDBTables()
		Dim sSQL As String

		'delete if already exists
		DeleteBackupDBTables()

		' SELECT INTO creates the backup table from the live one, with every column and row, and
		' fails if that table already exists, which is why any earlier backup is dropped first.
		sSQL = "SELECT * INTO [" & msSQLSymbolListTableBackup & "] FROM [" & msSQLSymbolListTable & "]"
		DBSystemLists.ExecuteNonQuery(sSQL)

		sSQL = "SELECT * INTO [" & msSQLSymbolFolderTableBackup & "] FROM [" & msSQLSymbolFolderTable & "]"
		DBSystemLists.ExecuteNonQuery(sSQL)

	End Sub


	''' <summary>
	''' replace the current lists with the backed up lists
	''' </summary>
	''' <remarks></remarks>
	Private Sub RestoreBackupDBTables()
		Dim sSQL As String

		' Both live tables are emptied before the reinsert so rows are not duplicated; INSERT with
		' SELECT * works because each backup was made by SELECT * INTO from the same table, giving
		' matching columns.
		sSQL = "DELETE * FROM [" & msSQLSymbolListTable & "]"
		DBSystemLists.ExecuteNonQuery(sSQL)

		sSQL = "DELETE * FROM [" & msSQLSymbolFolderTable & "]"
		DBSystemLists.ExecuteNonQuery(sSQL)

		sSQL = "INSERT INTO [" & msSQLSymbolListTable & "] SELECT * FROM [" & msSQLSymbolListTableBackup & "]"
		DBSystemLists.ExecuteNonQuery(sSQL)

		sSQL = "INSERT INTO [" & msSQLSymbolFolderTable & "] SELECT * FROM [" & msSQLSymbolFolderTableBackup & "]"
		DBSystemLists.ExecuteNonQuery(sSQL)

		' The copies are dropped once restored, so a second restore needs a fresh backup or its
		' INSERT statements have no source table.
		DeleteBackupDBTables()

	End Sub


	Private Sub DeleteBackupDBTables()
		Dim sSQL As String

		' Each DROP is guarded by an existence check, so calling this when no backup exists does
		' nothing.
		If DBSystemLists.TableExists(msSQLSymbolListTableBackup) Then
			sSQL = "DROP TABLE [" & msSQLSymbolListTableBackup & "]"
			DBSystemLists.ExecuteNonQuery(sSQL)
		End If

		If DBSystemLists.TableExists(msSQLSymbolFolderTableBackup) Then
			sSQL = "DROP TABLE [" & msSQLSymbolFolderTableBackup & "]"
			DBSystemLists.ExecuteNonQuery(sSQL)
		End If

	End Sub


	Private Sub ShowRestoreFailedMessage(ByVal sReason As String)
		' A non-empty reason gets two line breaks so it forms its own paragraph before the support
		' line; an empty reason adds nothing.
		If sReason.Length > 0 Then
			sReason += vbNewLine & vbNewLine
		End If
		NSMsgBox("The OmniScan Restore process failed." & vbNewLine & vbNewLine & sReason & "For help with this feature, please contact Customer Support.", MsgBoxStyle.Critical, "OmniScan Restore")
	End Sub


	Private Sub UpdateTimeframesCollection()
		Dim oBaseFolder As CSymbolListFolder
		Dim oSymbolList As CSymbolList
		Dim oCriteriaRule As CCriteriaRule
		Dim oTimeframe As CPeriod

		' The collection is rebuilt from scratch, so timeframes from removed rules do not linger;
		' the timeframe is the key, and how CPeriod compares as a key decides which timeframes
		' count as duplicates.
		mcolTimeframes.Clear()

		For Each oBaseFolder In Folders
			For Each oSymbolList In oBaseFolder.Lists
				For Each oCriteriaRule In oSymbolList.CriteriaRules
					If Not mcolTimeframes.ContainsKey(oCriteriaRule.Timeframe) Then
						' A new CPeriod built from Periodicity and Compression is stored instead
						' of the rule's own object, and it serves as both key and value.
						oTimeframe = New CPeriod(oCriteriaRule.Timeframe.Periodicity, oCriteriaRule.Timeframe.Compression)
						mcolTimeframes.Add(oTimeframe, oTimeframe)
					End If
				Next
			Next
		Next

	End Sub

#Region "DAO"

	Private Sub DAOCreateField(ByVal tbTable As dao.TableDef, _
						   ByVal sName As String, _
						   ByVal nType As dao.DataTypeEnum, _
						   ByVal nSize As Integer, _
						   ByVal bRequired As Boolean, ByVal oDefaultValue As Object)

		' nSize only matters for text fields; a date field whose default is given as a string has
		' that string converted by DateStringToUS, while other defaults are stored unchanged.
		Dim fldNew As dao.Field = tbTable.CreateField(sName, nType)
		fldNew.Required = bRequired
		If nType = dao.DataTypeEnum.dbDate And TypeOf oDefaultValue Is String Then
			fldNew.DefaultValue = DateStringToUS(CStr(oDefaultValue))
		Else
			fldNew.DefaultValue = oDefaultValue
		End If

		If nType = dao.DataTypeEnum.dbText Then
			fldNew.Size = nSize
		End If
		tbTable.Fields.Append(fldNew)
	End Sub

	Private Function DAOTableExists(ByVal oDatabase As dao.Database, ByVal sTableName As String) As Boolean
		Dim tbTable As dao.TableDef

		' Names are compared without regard to case; if no table matches, the loop ends and the
		' function returns the Boolean default, False.
		For Each tbTable In oDatabase.TableDefs
			If String.Compare(tbTable.Name, sTableName, True) = 0 Then
				Return True
			End If
		Next
	End Function

	<CLSCompliant(False)> _
	Public Function DAOFieldExists(ByVal td As dao.TableDef, _
							  ByVal sField As String) As Boolean
		Dim nFieldIdx As Integer
		Dim sExceptionInfo As String = String.Empty

		Try
			' Upper-casing both sides makes the match ignore case.
			Dim sNewFieldUC As String = UCase(sField)
			For nFieldIdx = 0 To td.Fields.Count - 1
				If UCase(td.Fields.Item(nFieldIdx).Name) = sNewFieldUC Then
					'// field was found
					Return True
				End If
			Next
			'// wasn't found
			Return False
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sExceptionInfo)

			' Only exceptions that FilterNativeException accepts are caught; it fills
			' sExceptionInfo with native details, which are appended to the log, and the function
			' then returns False.
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sExceptionInfo, False)

		End Try
	End Function

	<CLSCompliant(False)> _
	Public Function DAOIndexExists(ByVal td As dao.TableDef, _
							  ByVal sIndex As String) As Boolean
		Dim nIndexIdx As Integer
		Dim sExceptionInfo As String = String.Empty

		Try
			Dim sNewIndexUC As String = UCase(sIndex)
			For nIndexIdx = 0 To td.Indexes.Count - 1
				If UCase(td.Indexes.Item(nIndexIdx).Name) = sNewIndexUC Then
					'// index was found
					Return True
				End If
			Next
			'// wasn't found
			Return False
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sExceptionInfo)

			' Same handling as in DAOFieldExists: a filtered exception is logged and the result is
			' False.
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sExceptionInfo, False)

		End Try
	End Function

	<CLSCompliant(False)> _
	Public Sub DAOCreateIndex(ByVal db As dao.Database, _
						 ByVal sIndexName As String, _
						  ByVal sTableName As String, _
						  ByVal sFieldName As String, _
						  ByVal bUnique As Boolean, _
						  ByVal bPrimary As Boolean, _
						  ByVal bDisallowNull As Boolean, _
						  ByVal bIgnoreNull As Boolean)

		Dim sSQL As String
		Dim sExceptionInfo As String = String.Empty

		Try
			' With bUnique and bPrimary True and the other flags False, index idx on table T,
			' field F gives "CREATE UNIQUE INDEX idx ON T ([F] ASC) WITH PRIMARY "; only the field
			' name is bracketed.
			sSQL = "CREATE " & CStr(IIf(bUnique, "UNIQUE ", "")) & "INDEX " & sIndexName & " ON " & sTableName & " ([" & sFieldName & "] ASC)" & CStr(IIf(bPrimary Or bDisallowNull Or bIgnoreNull, " WITH ", "")) & CStr(IIf(bPrimary, "PRIMARY ", "")) & CStr(IIf(bDisallowNull, "DISALLOW NULL ", "")) & CStr(IIf(bIgnoreNull, "IGNORE NULL ", ""))
			db.Execute(sSQL)
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sExceptionInfo)

			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sExceptionInfo, False)

		End Try
	End Sub

#End Region

	''' <summary>
	''' convert the lists from our old format to the new one
	''' </summary>
	''' <remarks></remarks>
	Private Sub ConvertListsBackupV1ToV2()
		Dim sBackupV1 As String
		Dim sBackupAuto As String
		Dim sBackupManual As String

		' files and folders
		CopyDirectory(GetOmniScanApplicationDataPathV1(), False, GetOmniScanApplicationDataPath(), False, True, enuOverwriteMode.enuAlwaysOverwrite)
		' The old data folder is first copied over the current one, always overwriting files, and
		' then deleted with all its contents.
		Directory.Delete(GetOmniScanApplicationDataPathV1(), True)

		' rename the lists backup files
		sBackupV1 = GetOmniScanApplicationDataPath() & BACKUP_LISTS_FILENAME_V1
		sBackupAuto = GetOmniScanApplicationDataPath() & BACKUP_LISTS_FILENAME_AUTO
		sBackupManual = GetOmniScanApplicationDataPath() & BACKUP_LISTS_FILENAME_MANUAL
		' The single old backup file seeds both the automatic and manual backup files without
		' overwriting either one, and is then deleted.
		If File.Exists(sBackupV1) Then
			If Not File.Exists(sBackupAuto) Then
				File.Copy(sBackupV1, sBackupAuto)
			End If
			If Not File.Exists(sBackupManual) Then
				File.Copy(sBackupV1, sBackupManual)
			End If
			File.Delete(sBackupV1)
		End If

	End Sub


#Region "Progress Form Helpers"

	Private Sub SetProgressOverall(ByVal progressForm As frmBatchDownload, ByVal nProgress As Integer)
		' A Nothing form skips the update, so callers can run with no progress display.
		If progressForm IsNot Nothing Then
			progressForm.SetProgressOverall(nProgress)
		End If
	End Sub

	Private Sub SetStatusMessage(ByVal progressForm As frmBatchDownload, ByVal sMessage As String)
		If progressForm IsNot Nothing Then
			progressForm.SetStatusMessage(sMessage)
		End If
	End Sub


#End Region


End Class
