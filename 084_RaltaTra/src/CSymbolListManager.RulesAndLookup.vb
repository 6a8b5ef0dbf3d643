' Manages a symbol list's criteria rules, its static symbols and its start lists, and looks up
' folders and lists by ID or name. Most edits change the list in memory and then call
' UpdateOmniScript(oSymbolList, False). Several methods undo the edit when that call returns
' False, while MoveRuleUp, MoveRuleDown and DeleteStartList keep the change either way. The
' UpdateRule_ overloads only change rule objects in place and leave the script for the caller to
' refresh. Every method catches only the exceptions that FilterNativeException accepts; it logs
' them with the native info the filter fills in, then ends without a Return, so it yields False or
' Nothing.
Imports System.Runtime.InteropServices
Imports EldeLin
Imports OSUtility

Partial Public Class CSymbolListManager

	Public Function DeleteStartList(ByVal oSymbolList As CSymbolList, ByVal oStartList As CSymbolList) As Boolean
		Dim sNativeExceptionInfo As String = String.Empty
		Try
			' The script is refreshed only when CSymbolList.DeleteStartList reports success, and
			' its result becomes this method's result.
			If oSymbolList.DeleteStartList(oStartList) Then
				Return UpdateOmniScript(oSymbolList, False)
			End If
			Return False
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
		End Try
	End Function

	Public Function AddBlankRule(ByVal oSymbolList As CSymbolList) As CCriteriaRule
		Dim sNativeExceptionInfo As String = String.Empty
		Try
			' The new rule comes back to the caller, which can fill it through UpdateRule_Text or
			' UpdateRule_Range. No script refresh is done here.
			AddBlankRule = oSymbolList.CriteriaRules.AddRule_Blank
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
		End Try
	End Function

	Public Function AddRule(ByVal oSymbolList As CSymbolList, ByRef oCriteriaRule As CCriteriaRule) As Boolean
		Dim sNativeExceptionInfo As String = String.Empty
		Try
			' The rule is appended as passed and the script is not refreshed. True means only that
			' Add did not throw.
			oSymbolList.CriteriaRules.Add(oCriteriaRule)
			Return True
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
		End Try
	End Function

	Public Function DeleteRule(ByVal oSymbolList As CSymbolList, ByVal nIndex As Integer) As Boolean
		Dim sNativeExceptionInfo As String = String.Empty
		Try
			' This is the sole guard on nIndex. If Item or RemoveAt throws, the exception goes to
			' the filtered Catch below.
			If oSymbolList.CriteriaRules.Count >= nIndex Then
				Dim oCriteriaRule As CCriteriaRule
				' The rule is kept before removal so it can be put back at the same index if the
				' script update fails.
				oCriteriaRule = oSymbolList.CriteriaRules.Item(nIndex)
				oSymbolList.CriteriaRules.RemoveAt(nIndex)
				' The script is rebuilt from the shortened rule list before the update, and the
				' result of CreateOmniScript is not checked.
				CreateOmniScript(oSymbolList, True)
				If UpdateOmniScript(oSymbolList, False) Then
					Return True
				Else
					' Rolls back by putting the rule back at nIndex, so the rules are in their old
					' order again. The script rebuilt above is not rebuilt a second time.
					oSymbolList.CriteriaRules.Insert(nIndex, oCriteriaRule)
				End If
			End If
			Return False
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
		End Try
	End Function

	Public Function MoveRuleUp(ByVal oSymbolList As CSymbolList, ByVal nIndex As Integer) As Boolean
		Dim sNativeExceptionInfo As String = String.Empty
		Try
			' The first rule has no slot above it, so this is reported as no move.
			If nIndex = 0 Then
				Return False
			End If
			If oSymbolList.CriteriaRules.Count >= nIndex Then
				Dim oCriteriaRule As CCriteriaRule
				oCriteriaRule = oSymbolList.CriteriaRules.Item(nIndex)
				' Remove then insert shifts the rule one place up. With rules [A, B, C] and nIndex
				' 2, removing C gives [A, B], and inserting at 1 gives [A, C, B]. The new order
				' stays even when the update returns False.
				oSymbolList.CriteriaRules.RemoveAt(nIndex)
				oSymbolList.CriteriaRules.Insert(nIndex - 1, oCriteriaRule)
				Return UpdateOmniScript(oSymbolList, False)
			End If
			Return False
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
		End Try
	End Function

	Public Function MoveRuleDown(ByVal oSymbolList As CSymbolList, ByVal nIndex As Integer) As Boolean
		Dim sNativeExceptionInfo As String = String.Empty
		Try
			' The last rule has no slot below it. When the list is empty, Count - 1 is -1, so an
			' nIndex of 0 gets past this check.
			If nIndex = oSymbolList.CriteriaRules.Count - 1 Then
				Return False
			End If
			If oSymbolList.CriteriaRules.Count >= nIndex Then
				Dim oCriteriaRule As CCriteriaRule
				oCriteriaRule = oSymbolList.CriteriaRules.Item(nIndex)
				' With rules [A, B, C] and nIndex 0, removing A gives [B, C], and inserting at 1
				' gives [B, A, C]. As in MoveRuleUp, the order stays even when the update fails.
				oSymbolList.CriteriaRules.RemoveAt(nIndex)
				oSymbolList.CriteriaRules.Insert(nIndex + 1, oCriteriaRule)
				Return UpdateOmniScript(oSymbolList, False)
			End If
			Return False
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
		End Try
	End Function

	Public Function UpdateRule_Text(ByVal oCriteriaRule As CCriteriaRule, ByVal enuRuleType As enuCriteriaRuleType, ByVal sRuleText As String) As CCriteriaRule
		Dim sNativeExceptionInfo As String = String.Empty
		Try
			' The rule is mutated in place, so the returned object is the same instance that was
			' passed in. Nothing else on the rule is changed.
			oCriteriaRule.RuleText = sRuleText
			oCriteriaRule.CriteriaRuleType = enuRuleType
			UpdateRule_Text = oCriteriaRule
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
		End Try
	End Function

	Public Function UpdateRule_Text(ByVal oSymbolList As CSymbolList, ByVal nRuleIndex As Integer, ByVal enuRuleType As enuCriteriaRuleType, ByVal sRuleText As String) As CCriteriaRule
		Dim sNativeExceptionInfo As String = String.Empty
		Try
			' The upper bound is strict here, unlike the >= checks in DeleteRule and the Move
			' methods. Nothing is returned for an index at or past Count. A negative index is not
			' filtered out.
			If nRuleIndex < oSymbolList.CriteriaRules.Count Then
				Return UpdateRule_Text(oSymbolList.CriteriaRules(nRuleIndex), enuRuleType, sRuleText)
			Else
				Return Nothing
			End If
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
		End Try
	End Function

	Public Function UpdateRule_Range(ByVal oSymbolList As CSymbolList, ByVal nRuleIndex As Integer, ByVal enuRuleType As enuCriteriaRuleType, ByVal sFieldShortName As String, ByVal sFieldDisplayName As String, ByVal decLowerValue As Decimal, ByVal decUpperValue As Decimal) As CCriteriaRule
		Dim sNativeExceptionInfo As String = String.Empty
		Try
			' Same strict bounds check as the index overload of UpdateRule_Text. The rule found at
			' that index is then changed by the rule-object overload.
			If nRuleIndex < oSymbolList.CriteriaRules.Count Then
				Return UpdateRule_Range(oSymbolList.CriteriaRules(nRuleIndex), enuRuleType, sFieldShortName, sFieldDisplayName, decLowerValue, decUpperValue)
			Else
				Return Nothing
			End If
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
		End Try

	End Function

	Public Function UpdateRule_Range(ByVal oCriteriaRule As CCriteriaRule, ByVal enuRuleType As enuCriteriaRuleType, ByVal sFieldShortName As String, ByVal sFieldDisplayName As String, ByVal decLowerValue As Decimal, ByVal decUpperValue As Decimal) As CCriteriaRule
		Dim sNativeExceptionInfo As String = String.Empty
		Try
			With oCriteriaRule
				' The names and the rule type are set for every rule type. Only the three range
				' types below also set values, SQLText and RuleText, so for any other type those
				' keep their previous contents.
				.FieldShortName = sFieldShortName
				.FieldDisplayName = sFieldDisplayName
				.CriteriaRuleType = enuRuleType
				Select Case enuRuleType
					Case enuCriteriaRuleType.enuFundamentalRangeBoth
						.LowerValue = decLowerValue
						.UpperValue = decUpperValue
						' SQLText gets its numbers from NumericToUS, but RuleText uses
						' Decimal.ToString in the current culture. For display name "P/E" with
						' values 5 and 20, RuleText reads "P/E 5 To 20", and SQLText has the form
						' "[short] >= lower AND [short] <= upper AND [short] IS NOT NULL".
						.SQLText = String.Format("[{0}] >= {1} AND [{0}] <= {2} AND [{0}] IS NOT NULL", sFieldShortName, NumericToUS(decLowerValue), NumericToUS(decUpperValue))
						' IsUsingPercentage is read from the rule itself, not passed in, so it
						' only changes the display text. With it set, the example above reads "P/E
						' 5% To 20%".
						If .IsUsingPercentage Then
							.RuleText = String.Format("{0} {1}% To {2}%", sFieldDisplayName, decLowerValue.ToString, decUpperValue.ToString)
						Else
							.RuleText = sFieldDisplayName & " " & decLowerValue.ToString & " To " & decUpperValue.ToString
						End If
					Case enuCriteriaRuleType.enuFundamentalRangeLowerOnly
						' Only LowerValue is written here. UpperValue keeps whatever it held
						' before, and the SQL bounds the field from below only, still excluding
						' NULLs.
						.LowerValue = decLowerValue
						.SQLText = String.Format("[{0}] >= {1} AND [{0}] IS NOT NULL", sFieldShortName, NumericToUS(decLowerValue))
						If .IsUsingPercentage Then
							.RuleText = String.Format("{0} >= {1}%", sFieldDisplayName, decLowerValue.ToString)
						Else
							.RuleText = sFieldDisplayName & " >= " & decLowerValue.ToString
						End If
					Case enuCriteriaRuleType.enuFundamentalRangeUpperOnly
						' Only UpperValue is written here. LowerValue keeps its earlier value, and
						' the SQL bounds the field from above only.
						.UpperValue = decUpperValue
						.SQLText = String.Format("[{0}] <= {1} AND [{0}] IS NOT NULL", sFieldShortName, NumericToUS(decUpperValue))
						If .IsUsingPercentage Then
							.RuleText = String.Format("{0} <= {1}%", sFieldDisplayName, decUpperValue.ToString)
						Else
							.RuleText = sFieldDisplayName & " <= " & decUpperValue.ToString
						End If
				End Select
			End With
			Return oCriteriaRule
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
		End Try
	End Function

	Public Function AddStaticSymbol(ByVal oSymbolList As CSymbolList, ByVal sStaticSymbols() As String) As Boolean
		Dim sNativeExceptionInfo As String = String.Empty
		Try
			' All symbols are added before one script update, so a batch either stays in place or
			' is undone as a whole.
			For Each sSymbol As String In sStaticSymbols
				oSymbolList.StaticSymbols.Add(sSymbol)
			Next
			If UpdateOmniScript(oSymbolList, False) Then
				Return True
			Else
				For Each sSymbol As String In sStaticSymbols
					' Rolls back by removing the same strings that were just added. If an
					' exception escapes to the Catch instead, nothing is undone.
					oSymbolList.StaticSymbols.Remove(sSymbol)
				Next
			End If
			Return False
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
		End Try
	End Function

	Public Function DeleteStaticSymbol(ByVal oSymbolList As CSymbolList, ByVal sStaticSymbols() As String) As Boolean
		Dim sNativeExceptionInfo As String = String.Empty
		Try
			For Each sSymbol As String In sStaticSymbols
				' This mirrors AddStaticSymbol. All symbols are removed, and they are added back
				' if the script update returns False.
				oSymbolList.StaticSymbols.Remove(sSymbol)
			Next
			If UpdateOmniScript(oSymbolList, False) Then
				Return True
			Else
				For Each sSymbol As String In sStaticSymbols
					oSymbolList.StaticSymbols.Add(sSymbol)
				Next
			End If
			Return False
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
		End Try
	End Function

#Region "  Symbol List Related Properties & Methods"

	Public Function FindFolderByID(ByVal colFolders As CSymbolListFolderCollection, ByVal sFolderID As String) As CSymbolListFolder
		Dim sNativeExceptionInfo As String = String.Empty
		Try
			' Passing Nothing searches the manager's own Folders. Only the given collection is
			' scanned, not any nested folders, and the first match wins.
			If colFolders Is Nothing Then colFolders = Folders
			Dim oFolder As CSymbolListFolder
			For Each oFolder In colFolders
				If oFolder.FolderID = sFolderID Then
					Return oFolder
				End If
			Next
			Return Nothing
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
		End Try
	End Function

	Public Function FindFolderByName(ByVal colFolders As CSymbolListFolderCollection, ByVal sFolderName As String) As CSymbolListFolder
		Dim sNativeExceptionInfo As String = String.Empty
		Try
			' Same search as FindFolderByID, but it matches on FolderName and returns the first
			' folder with that name.
			If colFolders Is Nothing Then colFolders = Folders
			Dim oFolder As CSymbolListFolder
			For Each oFolder In colFolders
				If oFolder.FolderName = sFolderName Then
					Return oFolder
				End If
			Next
			Return Nothing
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
		End Try
	End Function

	Public Function FindListByID(ByVal colFolders As CSymbolListFolderCollection, ByVal sListID As String) As CSymbolList
		Dim sNativeExceptionInfo As String = String.Empty
		Try
			' A null ID returns Nothing at once, so the IsMGSymbol check and Substring never see
			' null.
			If sListID Is Nothing Then Return Nothing
			If colFolders Is Nothing Then colFolders = Folders
			If IsMGSymbol(sListID) Then
				' When IsMGSymbol accepts the ID, its first two characters are dropped before the
				' search, so lists are compared on the ID without them.
				sListID = sListID.Substring(2)
			End If
			Dim oFolder As CSymbolListFolder
			For Each oFolder In colFolders
				Dim oList As CSymbolList
				For Each oList In oFolder.Lists
					If oList.ListID = sListID Then
						Return oList
					Else
						' The search goes depth-first. A top-level list is checked, then the
						' sublists found through its own FindListByID, before moving on to its
						' sibling. The first match in folder order is returned.
						Dim oSubList As CSymbolList = oList.FindListByID(sListID)
						If Not oSubList Is Nothing Then
							Return oSubList
						End If
					End If
				Next
			Next
			Return Nothing
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
		End Try
	End Function

	Public Function FindListByIDForImport(ByVal sListID As String, ByVal sListName As String) As CSymbolList
		Dim sNativeExceptionInfo As String = String.Empty
		Try
			For Each oFolder As CSymbolListFolder In Folders
				For Each oList As CSymbolList In oFolder.Lists
					' ID and name must both match. The plain And evaluates both comparisons every
					' time, and unlike FindListByID the ID is searched exactly as given.
					If oList.ListID = sListID And oList.ListName = sListName Then
						Return oList
					Else
						Dim oSubList As CSymbolList = oList.FindListByIDForImport(sListID, sListName)
						If Not oSubList Is Nothing Then
							Return oSubList
						End If
					End If
				Next
			Next
			Return Nothing
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
		End Try
	End Function

	Public Function FindListByName(ByVal sListName As String) As CSymbolList
		Dim sNativeExceptionInfo As String = String.Empty
		Try
			For Each oFolder As CSymbolListFolder In Folders
				For Each oList As CSymbolList In oFolder.Lists
					' The name match ignores case, and the search recurses into sublists in the
					' same depth-first order as FindListByID.
					If String.Compare(oList.ListName, sListName, True) = 0 Then
						Return oList
					Else
						Dim oSubList As CSymbolList = oList.FindListByName(sListName)
						If Not oSubList Is Nothing Then
							Return oSubList
						End If
					End If
				Next
			Next
			Return Nothing
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
		End Try
	End Function

	Public Function FindNewListName(
		ByVal sDefaultName As String,
		ByVal bForCopy As Boolean) As String
		Dim sNativeExceptionInfo As String = String.Empty
		Try
			Dim nOffSet As Integer = 1
			Dim sNewName As String = sDefaultName
			' Placeholder {0} is the default name and {1} is the counter, so the copy format puts
			' the counter after "Copy".
			Dim sFmt As String = CStr(IIf(bForCopy, "Copy ({1}) of {0}", "{0} ({1})"))
			If bForCopy Then
				' A copy first tries "Copy of Name" with no number and returns it if that name is
				' free.
				sNewName = String.Format("Copy of {0}", sNewName)
				If Not ListNameExists(sNewName) Then
					Return sNewName
				End If
			End If
			While ListNameExists(sNewName)
				' The counter starts at 1, so the first numbered try is 2. If "Growth" exists, the
				' result is "Growth (2)". A copy of "Growth" whose "Copy of Growth" exists becomes
				' "Copy (2) of Growth", then "Copy (3) of Growth", and so on.
				nOffSet = nOffSet + 1
				sNewName = String.Format(sFmt, sDefaultName, nOffSet)
			End While
			Return sNewName
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
		End Try
	End Function

	Public Function ListNameExists(ByVal sListName As String) As Boolean
		Dim sNativeExceptionInfo As String = String.Empty
		Try
			' A name counts as taken only when a list has that name and also the file name
			' CSymbolList.ListFileName derives from it, both compared without case. Only lists
			' directly inside each folder are checked, not sublists.
			Dim sFileName As String = CSymbolList.ListFileName(sListName)
			For Each oFolder As CSymbolListFolder In Folders
				For Each oList As CSymbolList In oFolder.Lists
					If String.Compare(oList.ListName, sListName, True) = 0 AndAlso
					String.Compare(oList.ListFileName, sFileName, True) = 0 Then
						Return True
					End If
				Next
			Next
			Return False
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
		End Try
	End Function

	Public Function FindNewFolderName(ByVal colFolders As CSymbolListFolderCollection, ByVal sDefaultFolderName As String) As String
		Dim sNativeExceptionInfo As String = String.Empty
		Try
			Dim sNewFolderName As String
			' The counter starts at 0, so the first suffix tried is (1), unlike FindNewListName.
			Dim nOffSet As Integer = 0
			If colFolders Is Nothing Then colFolders = Folders
			' A blank or whitespace-only name falls back to "New Folder". If "New Folder" and "New
			' Folder (1)" both exist, the result is "New Folder (2)". FolderNameExists looks only
			' in colFolders, which defaults to Folders.
			If sDefaultFolderName.Trim.Length = 0 Then
				sDefaultFolderName = "New Folder"
			End If
			sNewFolderName = sDefaultFolderName
			While FolderNameExists(colFolders, sNewFolderName)
				nOffSet = nOffSet + 1
				sNewFolderName = String.Format("{0} ({1})", sDefaultFolderName, nOffSet)
			End While
			Return sNewFolderName
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
		End Try
	End Function

#End Region

End Class
