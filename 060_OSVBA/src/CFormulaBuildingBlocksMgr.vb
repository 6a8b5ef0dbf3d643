' Keeps a catalogue of formula building blocks (price fields, operators, editor keywords and named
' formulas) grouped by category. It also turns indicator class names and parameter values into the
' short formula text used in expressions. GetInstance creates the single shared manager and
' reloads the editor's keyword attribute list, which AddLanguageKeywords and GetShortName both
' read, so it must run before either of them. Initialize rebuilds the category table: it adds the
' "All" category first, which AddBlock uses as the master duplicate-check index, and then fills
' the other categories in a fixed order. Name lookups search only the "All" list, while the
' name-conversion helpers rely on three fixed class-name arrays and per-class Select Case blocks.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports EldeLin
Imports OSUtility
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports Editor

Public Class CFormulaBuildingBlocksMgr

	''' <summary>
	''' Selects a branch in GetInputData; HasEnumerationField passes one member per supported class,
	''' and all three branches map the same numbers to the same price letters.
	''' </summary>
	Private Enum enumClassType
		CMovingAverageEnvelope = 0
		CMovingAverateAdaptive = 1
		CStandardErrorbands = 2
	End Enum

	''' <summary>
	''' Name of the category that holds every block; AddBlock checks duplicates against it, and
	''' GetBlock, ShortNameExists and LongNameExists search only this list.
	''' </summary>
	Public Const ALL_CATEGORY As String = "All"

	''' <summary>
	''' Set by AddNamedFormulas from CNamedFormulaMgr.GetInstance and used there to load each
	''' named-formula script type.
	''' </summary>
	Private WithEvents moNamedFormulaMgr As CNamedFormulaMgr
	''' <summary>
	''' The single shared instance handed out by GetInstance.
	''' </summary>
	Private Shared moFormulaBuildingBlocks As CFormulaBuildingBlocksMgr
	''' <summary>
	''' Editor control created once, together with the first instance.
	''' </summary>
	Private Shared moTextEditorControl As Editor.TextEditorControl
	''' <summary>
	''' Editor keyword attributes, replaced on every GetInstance call; AddLanguageKeywords and
	''' GetShortName iterate over it, so it is Nothing until GetInstance has run.
	''' </summary>
	Private Shared mcolVBAAttributeList As SortedList

	''' <summary>
	''' Maps a category name to a SortedList of blocks, and each inner list is keyed by the block's
	''' ShortName. Initialize replaces this table, so every rebuild discards earlier blocks.
	''' </summary>
	Private mcolCategories As New SortedList (10)

	''' <summary>
	''' Class names that IsIgnoreClassNames reports as ignored; matching drops any namespace, trims
	''' and ignores case.
	''' </summary>
	Private masIgnorsClassNames () As String = {"CEquityCurve", "CPivotPoints", "CPointAndFigure", _
												"CVotedSignalsInd", "CDSRInd", "CDARInd", "CDANInd", _
												"CGMMAInd"}
	''' <summary>
	''' Classes whose formula text is built by GetShortNameAndParamsArray or GetRightFullName
	''' instead of being read from the keyword list; both IsSpecialCase overloads test membership
	''' here.
	''' </summary>
	Private masSpecialsClassNames () As String = {"CHighestVolume", "CLinearRegressionMA", "CVolumeMA", _
												  "CVolumeROC", "CGapCounter", _
                                                  "CIndMovingAverageOfRSIIndicator"}
	''' <summary>
	''' Classes whose last parameter is left out of the default parameter string that
	''' GetDefaultParams builds for a keyword block.
	''' </summary>
	Private masIgnoreLastParam () As String = {"CShiftedMA", "CMoneyZone", "CValueLine", "CVolumeAtPrice", _
											   "CVolumeHeatIndicator", "CIntrinsicTrendIndLine", "CMarketStrength", _
											   "CRhinoFirstPrint", "CRhinoHarmonic"}
	''' <summary>
	''' Set only at the end of a complete Initialize run, so an exception in any Add step leaves it
	''' False.
	''' </summary>
	Private mbIsInitialized As Boolean

	''' <summary>
	''' Public members share one error pattern: the Catch runs only when FilterNativeException
	''' returns True, logs through LogError, and then the member ends without a Return. A function
	''' therefore yields its type's default value (Nothing or False).
	''' </summary>
	Public ReadOnly Property IsInitialized () As Boolean
		Get
			Dim sNativeCodeStackInfo As String = String.Empty

			Try
				IsInitialized = mbIsInitialized
			Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeCodeStackInfo)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeCodeStackInfo, False)
			End Try
		End Get
	End Property

	''' <summary>
	''' Returns the category names in the SortedList's key order, so "All" appears in sorted
	''' position among the others rather than first. With no categories the array is empty, because
	''' its upper bound is -1.
	''' </summary>
	Public ReadOnly Property Categories () As String ()
		Get
			Dim sNativeCodeStackInfo As String = String.Empty

			Try
				Dim iIndex As Integer
				Dim asCategories (mcolCategories.Count - 1) As String

				For iIndex = 0 To mcolCategories.Count - 1
					asCategories (iIndex) = mcolCategories.GetKey (iIndex)
				Next

				Categories = asCategories
			Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeCodeStackInfo)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeCodeStackInfo, False)
			End Try
		End Get
	End Property

	''' <summary>
	''' Private, so instances come only from GetInstance.
	''' </summary>
	Private Sub New ()
		MyBase.New ()
	End Sub

	''' <summary>
	''' Creates the instance and the editor control on the first call only; every call returns the
	''' same shared object.
	''' </summary>
	Public Shared Function GetInstance () As CFormulaBuildingBlocksMgr
		Dim sNativeCodeStackInfo As String = String.Empty

		Try
			If moFormulaBuildingBlocks Is Nothing Then
				moFormulaBuildingBlocks = New CFormulaBuildingBlocksMgr

				moTextEditorControl = New Editor.TextEditorControl(False, AppPath, msLanguageDll)
			End If

			' Placed outside the If so that each call replaces the shared list with the editor's
			' current attribute list; callers that need fresh keywords call GetInstance again
			' before Initialize.
			mcolVBAAttributeList = Editor.TextEditorControl.GetAttributeList()

			GetInstance = moFormulaBuildingBlocks
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeCodeStackInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeCodeStackInfo, False)
		End Try
	End Function

	''' <summary>
	''' Forwards to the four-flag overload with every group switched on.
	''' </summary>
	Public Sub Initialize (nVBAScriptType As enumVBAScriptType)
		Dim sNativeCodeStackInfo As String = String.Empty

		Try
			Initialize (True, True, True, True)
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeCodeStackInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeCodeStackInfo, False)
		End Try
	End Sub

	''' <summary>
	''' The order of the Add calls matters because AddBlock keeps the first block stored for a short
	''' name. Operators therefore win over keywords, keywords over price data, and all of these over
	''' named formulas that share a short name.
	''' </summary>
	Public Sub Initialize (bAddOperators As Boolean, _
						   bAddLanguageKeywords As Boolean, _
						   bAddPriceData As Boolean, _
						   bAddNamedFormulas As Boolean)

		Dim sNativeCodeStackInfo As String = String.Empty

		Try
			' A new table means a repeated Initialize starts empty instead of merging into the
			' blocks from an earlier run.
			mcolCategories = New SortedList (10)

			' Must come first: AddBlock reads the "All" list without a null check, and every later
			' Add step goes through AddBlock.
			AddCategory (ALL_CATEGORY)
			If bAddOperators Then AddOperators ()
			If bAddLanguageKeywords Then AddLanguageKeywords ()
			If bAddPriceData Then AddPriceData ()
			If bAddNamedFormulas Then AddNamedFormulas ()

			mbIsInitialized = True
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeCodeStackInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeCodeStackInfo, False)
		End Try
	End Sub

	''' <summary>
	''' Returns False when the name already exists and leaves its block list untouched; otherwise
	''' stores a new empty list for the category.
	''' </summary>
	Private Function AddCategory (ByVal sCategoryName As String) As Boolean
		If mcolCategories.ContainsKey (sCategoryName) Then
			Return False
		End If

		mcolCategories.Add (sCategoryName, New SortedList (10))
		Return True
	End Function

	''' <summary>
	''' Blocks are keyed by ShortName, and the duplicate check runs only against the "All" list, so
	''' a short name is unique across all categories. For example, if a second block with ShortName
	''' "C" arrives in another category, it is rejected and appears in neither list. The category is
	''' created even when the block is rejected, so a rejected block can leave an empty category
	''' that Categories still lists.
	''' </summary>
	Private Function AddBlock (oBuildingBlock As CFormulaBuildingBlock) As Boolean
		Dim colBuildingBlocks As SortedList = GetBlockCollection (ALL_CATEGORY)

        AddCategory (oBuildingBlock.Category)

        If Not colBuildingBlocks.ContainsKey(oBuildingBlock.ShortName) Then
            colBuildingBlocks.Add(oBuildingBlock.ShortName, oBuildingBlock)
            ' Fetched after AddCategory above, so the category's list is guaranteed to exist here.
            GetBlockCollection(oBuildingBlock.Category).Add(oBuildingBlock.ShortName, oBuildingBlock)
        Else
            Return False
        End If

        Return True
	End Function

	''' <summary>
	''' Looks up the short name in the "All" list and returns Nothing when it is absent. The
	''' SortedList's default comparer treats "c" and "C" as different keys.
	''' </summary>
	Public Function GetBlock (sBlockName As String) As CFormulaBuildingBlock
		Dim sNativeCodeStackInfo As String = String.Empty

		Try
			Dim colBuildingBlocks As SortedList = GetBlockCollection (ALL_CATEGORY)

			If colBuildingBlocks.ContainsKey (sBlockName) Then
				Return colBuildingBlocks.Item (sBlockName)
			End If

			Return Nothing
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeCodeStackInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeCodeStackInfo, False)
		End Try
	End Function

	''' <summary>
	''' sExistsInCategory is filled whenever the name is found, even when the result is False
	''' because the block is in "Criteria Library" and exclusion was requested. When the name is not
	''' found, it is left as the caller passed it.
	''' </summary>
	Public Function ShortNameExists (ByVal sCheckName As String, _
									 ByVal bExcludeCriteriaLibrary As Boolean, _
									 ByRef sExistsInCategory As String) As Boolean

		Dim sNativeCodeStackInfo As String = String.Empty

		Try
			Dim oBuildingBlock As CFormulaBuildingBlock
			Dim colFormulaBuildingBlocks As SortedList = GetBlockCollection (ALL_CATEGORY)

			If colFormulaBuildingBlocks.ContainsKey (sCheckName) Then
				oBuildingBlock = colFormulaBuildingBlocks.Item (sCheckName)
				sExistsInCategory = oBuildingBlock.Category
				' Plain = comparison, so only the exact spelling and case "Criteria Library"
				' counts as excluded.
				If bExcludeCriteriaLibrary AndAlso sExistsInCategory = "Criteria Library" Then
					Return False
				Else
					Return True
				End If
			End If

			Return False
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeCodeStackInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeCodeStackInfo, False)
		End Try
	End Function

    ''' <summary>
    ''' Scans the blocks in short-name order and compares LongName without regard to case. The first
    ''' matching block decides the result without looking further, including a False for an excluded
    ''' "Criteria Library" block.
    ''' </summary>
    Public Function LongNameExists(ByVal sCheckName As String, _
                                     ByVal bExcludeCriteriaLibrary As Boolean, _
                                     ByRef sExistsInCategory As String) As Boolean
        Dim sNativeCodeStackInfo As String = String.Empty

        Try
            Dim colFormulaBuildingBlocks As SortedList = GetBlockCollection(ALL_CATEGORY)

            Dim oBuildingBlock As CFormulaBuildingBlock
            Dim iIterator As Integer
            For iIterator = 0 To colFormulaBuildingBlocks.Count - 1
                oBuildingBlock = colFormulaBuildingBlocks.GetByIndex(iIterator)
                If String.Compare(oBuildingBlock.LongName, sCheckName, True) = 0 Then
                    sExistsInCategory = oBuildingBlock.Category
                    If bExcludeCriteriaLibrary AndAlso sExistsInCategory = "Criteria Library" Then
                        Return False
                    Else
                        Return True
                    End If
                End If
            Next
            Return False
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeCodeStackInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeCodeStackInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' OrElse runs LongNameExists only when ShortNameExists returned False, and it may then
    ''' overwrite sExistsInCategory. For example, a "Criteria Library" short name with exclusion on
    ''' gives False, the long-name scan may find the same block again, and the result is False with
    ''' "Criteria Library" as the category.
    ''' </summary>
    Public Function NameExists(ByVal sCheckName As String, _
                             ByVal bExcludeCriteriaLibrary As Boolean, _
                             ByRef sExistsInCategory As String) As Boolean
        Dim sNativeCodeStackInfo As String = String.Empty

        Try
            Return ShortNameExists(sCheckName, bExcludeCriteriaLibrary, sExistsInCategory) OrElse LongNameExists(sCheckName, bExcludeCriteriaLibrary, sExistsInCategory)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeCodeStackInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeCodeStackInfo, False)
        End Try
    End Function

	''' <summary>
	''' Returns the stored list itself, so adding or removing entries on the result changes the
	''' manager's contents; returns Nothing for an unknown category name.
	''' </summary>
	Public Function GetBlockCollection (sCategoryName As String) As SortedList
		Dim sNativeCodeStackInfo As String = String.Empty

		Try
			If mcolCategories.ContainsKey (sCategoryName) Then
				Return DirectCast (mcolCategories.Item (sCategoryName), SortedList)
			End If

			Return Nothing
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeCodeStackInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeCodeStackInfo, False)
		End Try
	End Function

	''' <summary>
	''' Passes every argument to the CFormulaBuildingBlock constructor in the same order.
	''' </summary>
	Private Function CreateNewBlock (sCategory As String, _
									  sLongName As String, _
									  sShortName As String, _
									  sLongFormula As String, _
									  sShortFormula As String, _
									  enuLongOrShort As Editor.CProperty.enuLongsShorts, _
									  sDefaultParams As String, _
									  sDataParams As String, _
									  bUseShortnameOnly As Boolean, _
									  sCodeBehind As String, _
									  enuMemberType As System.Reflection.MemberTypes) As CFormulaBuildingBlock

		Return New CFormulaBuildingBlock (sCategory, _
										  sLongName, _
										  sShortName, _
										  sLongFormula, _
										  sShortFormula, _
										  enuLongOrShort, _
										  sDefaultParams, _
										  sDataParams, _
										  bUseShortnameOnly, _
										  sCodeBehind, _
										  enuMemberType)

	End Function

	''' <summary>
	''' Each price field is stored under its one-letter short name, so GetBlock("C") returns the
	''' Close block. Its long name and long formula are the full word.
	''' </summary>
	Public Sub AddPriceData ()
		Dim sNativeCodeStackInfo As String = String.Empty

		Try
			AddBlock (CreateNewBlock ("Pricing Data", "Open", "O", "Open", "O", _
									  CProperty.enuLongsShorts.Both, "", "", _
									  False, "", MemberTypes.Field))
			AddBlock (CreateNewBlock ("Pricing Data", "High", "H", "High", "H", _
									  CProperty.enuLongsShorts.Both, "", "", _
									  False, "", MemberTypes.Field))
			AddBlock (CreateNewBlock ("Pricing Data", "Low", "L", "Low", "L", _
									  CProperty.enuLongsShorts.Both, "", "", _
									  False, "", MemberTypes.Field))
			AddBlock (CreateNewBlock ("Pricing Data", "Close", "C", "Close", "C", _
									  CProperty.enuLongsShorts.Both, "", "", _
									  False, "", MemberTypes.Field))
			AddBlock (CreateNewBlock ("Pricing Data", "Volume", "V", "Volume", "V", _
									  CProperty.enuLongsShorts.Both, "", "", _
									  False, "", MemberTypes.Field))
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeCodeStackInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeCodeStackInfo, False)
		End Try
	End Sub

	''' <summary>
	''' The symbol serves as short name, long formula and short formula, and every operator is
	''' created with bUseShortnameOnly True. Because keys are whole symbols, "&gt;" and "&gt;=" are
	''' separate entries.
	''' </summary>
	Public Sub AddOperators ()
		Dim sNativeCodeStackInfo As String = String.Empty

		Try
			Dim sCategory As String = "Operators"
			AddBlock (CreateNewBlock (sCategory, "Add", "+", "+", "+", _
									  CProperty.enuLongsShorts.Both, "", "", _
									  True, "", MemberTypes.Field))
			AddBlock (CreateNewBlock (sCategory, "Subtract", "-", "-", "-", _
									  CProperty.enuLongsShorts.Both, "", "", _
									  True, "", MemberTypes.Field))
			AddBlock (CreateNewBlock (sCategory, "Multiply", "*", "*", "*", _
									  CProperty.enuLongsShorts.Both, "", "", _
									  True, "", MemberTypes.Field))
			AddBlock (CreateNewBlock (sCategory, "Divide", "/", "/", "/", _
									  CProperty.enuLongsShorts.Both, "", "", _
									  True, "", MemberTypes.Field))

			'Connectors
			AddBlock (CreateNewBlock (sCategory, "AND (Connector)", "AND", "AND", "AND", _
									  CProperty.enuLongsShorts.Both, "", "", _
									  True, "", MemberTypes.Field))
			AddBlock (CreateNewBlock (sCategory, "OR (Connector)", "OR", "OR", "OR", _
									  CProperty.enuLongsShorts.Both, "", "", _
									  True, "", MemberTypes.Field))

			'Logical operators
			AddBlock (CreateNewBlock (sCategory, "Greater Than", ">", ">", ">", _
									  CProperty.enuLongsShorts.Both, "", "", _
									  True, "", MemberTypes.Field))
			AddBlock (CreateNewBlock (sCategory, "Greater Than Or Equal", ">=", ">=", ">=", _
									  CProperty.enuLongsShorts.Both, "", "", _
									  True, "", MemberTypes.Field))
			AddBlock (CreateNewBlock (sCategory, "Equals", "=", "=", "=", _
									  CProperty.enuLongsShorts.Both, "", "", _
									  True, "", MemberTypes.Field))
			AddBlock (CreateNewBlock (sCategory, "Less Than Or Equal", "<=", "<=", "<=", _
									  CProperty.enuLongsShorts.Both, "", "", _
									  True, "", MemberTypes.Field))
			AddBlock (CreateNewBlock (sCategory, "Less Than", "<", "<", "<", _
									  CProperty.enuLongsShorts.Both, "", "", _
									  True, "", MemberTypes.Field))
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeCodeStackInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeCodeStackInfo, False)
		End Try
	End Sub

	''' <summary>
	''' An empty filter lets every keyword category through the overload below.
	''' </summary>
	Public Sub AddLanguageKeywords ()
		Dim sNativeCodeStackInfo As String = String.Empty

		Try
			AddLanguageKeywords ("")
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeCodeStackInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeCodeStackInfo, False)
		End Try
	End Sub

	''' <summary>
	''' Filters the editor attributes by category, where the comparison ignores case and an empty
	''' filter matches all. Math, Indicator, Patterns and Plugins map to block categories named
	''' through TL, and any spelling of TIME keeps its own name. SDK, Fundamentals and all other
	''' categories are skipped. Patterns and Plugins also require gdelCreatePlottable to return an
	''' object for the class.
	''' </summary>
	Public Sub AddLanguageKeywords (sCategory As String)
		Dim sSubCategory As String
		Dim sNativeCodeStackInfo As String = String.Empty

		Try
			Dim iIndex As Integer
			Dim oAttributeProperty As Editor.TextEditorControl.KeywordProperty
			Dim oBuildingBlock As CFormulaBuildingBlock
			Dim bAdd As Boolean
			Dim bUseShortnameOnly As Boolean

			' Requires GetInstance to have loaded mcolVBAAttributeList; on Nothing, the Count call
			' throws and the Catch below takes over.
			For iIndex = 0 To mcolVBAAttributeList.Count - 1
				oAttributeProperty = DirectCast(mcolVBAAttributeList.GetByIndex(iIndex), Editor.TextEditorControl.KeywordProperty)

				If sCategory.Length = 0 OrElse StrComp(oAttributeProperty.sCategory, sCategory, CompareMethod.Text) = 0 Then
					bAdd = True
					' Reset for each entry; keyword blocks are never marked shortname-only.
					bUseShortnameOnly = False

					Select Case oAttributeProperty.sCategory
						Case "Math" : sSubCategory = TL("Math Functions")

						Case "Indicator" : sSubCategory = TL("Indicators")

						Case "Patterns" : sSubCategory = TL("Patterns")
							bAdd = gdelCreatePlottable(oAttributeProperty.sClassName) IsNot Nothing

						Case "Plugins" : sSubCategory = TL("Premium Indicators")
							bAdd = gdelCreatePlottable(oAttributeProperty.sClassName) IsNot Nothing

						Case "SDK" : bAdd = False

						Case "Fundamentals" : bAdd = False

						' ToUpper makes the test case-insensitive, so "Time" and "TIME" both pass,
						' and each keeps its exact spelling as the category name.
						Case Else : bAdd = (oAttributeProperty.sCategory.ToUpper = "TIME")
							If bAdd Then sSubCategory = oAttributeProperty.sCategory
					End Select
					' sSubCategory is declared outside the loop, but every branch that leaves bAdd
					' True assigns it for the current entry. The length test still drops an entry
					' whose translated category name is empty.
					If bAdd AndAlso sSubCategory.Length > 0 Then
						' Qualified names fill both the name and formula fields. The default
						' parameters combine the plottable class's fixed values with the
						' attribute's own sParams.
						oBuildingBlock = CreateNewBlock(sSubCategory, _
													 oAttributeProperty.sQualifiedLongName, _
													 oAttributeProperty.sQualifiedShortName, _
													 oAttributeProperty.sQualifiedLongName, _
													 oAttributeProperty.sQualifiedShortName, _
													 oAttributeProperty.enuLongOrShort, _
													 GetDefaultParams(oAttributeProperty.sClassName, oAttributeProperty.sParams), _
													 oAttributeProperty.sData, _
													 bUseShortnameOnly, _
													 "", _
													 oAttributeProperty.enuMemberType)
						' Copied after construction because the constructor has no parameter for
						' it; IsCategoryAvailableForUserType reads this mask.
						oBuildingBlock.enuExcludedUserTypes = oAttributeProperty.enuExcludedUserTypes
						AddBlock(oBuildingBlock)
					End If
				End If
			Next
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeCodeStackInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeCodeStackInfo, False)
		End Try
    End Sub

	''' <summary>
	''' Loads four named-formula script types in a fixed order, initializing each on the shared
	''' manager before its collection is read. FormulaName fills all four name and formula fields,
	''' and FormulaText becomes the code-behind. A name that appears in several script types, or
	''' that matches an existing short name, is kept only the first time. Exceptions raised here are
	''' handled by Initialize's Catch.
	''' </summary>
	Private Sub AddNamedFormulas ()
		Dim oBuildingBlock As CFormulaBuildingBlock
		Const sCategory As String = "Criteria Library"

		moNamedFormulaMgr = CNamedFormulaMgr.GetInstance ()

		For Each enuScriptType As enumVBAScriptType In New enumVBAScriptType () { enumVBAScriptType.enuNamedFormulas, _
																					enumVBAScriptType.enuNamedFormulaMarketState, _
																					enumVBAScriptType.enuNamedFormulaTradeFiltering, _
																					enumVBAScriptType.enuNamedFormulaTradeRanking }
			moNamedFormulaMgr.Initialize (enuScriptType)
			Dim colNamedFormula As SortedList = moNamedFormulaMgr.TechnicalFormulaCollection (enuScriptType)
			Dim iIndex As Integer
			For iIndex = 0 To colNamedFormula.Count - 1
				With DirectCast (colNamedFormula.GetByIndex (iIndex), CNamedFormula)
					oBuildingBlock = CreateNewBlock (sCategory, .FormulaName, .FormulaName, .FormulaName, .FormulaName, _
													 CProperty.enuLongsShorts.Both, "", "", False, .FormulaText, MemberTypes.Method)
					AddBlock (oBuildingBlock)
				End With
			Next
			colNamedFormula = Nothing
		Next
	End Sub

	''' <summary>
	''' Returns AddBlock's result, which is False for a duplicate short name; the ByRef argument is
	''' never reassigned.
	''' </summary>
	Public Function AddBuildingBlock (ByRef oFormulaBuildingBlock As CFormulaBuildingBlock) As Boolean
		Dim sNativeCodeStackInfo As String = String.Empty

		Try
			AddBuildingBlock = AddBlock (oFormulaBuildingBlock)
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeCodeStackInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeCodeStackInfo, False)
		End Try
	End Function

	''' <summary>
	''' Adds each value that is a CFormulaBuildingBlock and silently skips other values. A duplicate
	''' makes the result False, but later blocks are still added: with three blocks where the second
	''' repeats an existing short name, the first and third are added and False is returned. A
	''' Nothing or empty list returns True.
	''' </summary>
	Public Function AddBuildingBlocks (ByRef colFormulaBuildingBlocks As SortedList) As Boolean
		Dim sNativeCodeStackInfo As String = String.Empty

		Dim iIndex As Integer
		Dim bError As Boolean

		Try
			If colFormulaBuildingBlocks IsNot Nothing AndAlso colFormulaBuildingBlocks.Count > 0 Then
				For iIndex = 0 To colFormulaBuildingBlocks.Count - 1
					If TypeOf colFormulaBuildingBlocks.GetByIndex (iIndex) Is CFormulaBuildingBlock Then
						If Not AddBlock (colFormulaBuildingBlocks.GetByIndex (iIndex)) Then
							bError = True
						End If
					End If
				Next
			End If

			Return Not bError
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeCodeStackInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeCodeStackInfo, False)
		End Try
	End Function

    ''' <summary>
    ''' Returns the editor's other name for the given short name, and falls back to the short name
    ''' itself when the editor returns an empty string.
    ''' </summary>
    Private Function GetLongName(ByVal sShortName As String) As String
        GetLongName = Editor.TextEditorControl.GetOtherName(sShortName, True)

        If GetLongName.Length = 0 Then
            GetLongName = sShortName
        End If
    End Function


    ''' <summary>
    ''' Joins the class defaults and the attribute's params with a comma, adding each part only when
    ''' it is non-empty. For example, defaults "14,2" and sParams "C" give "14,2,C", and an empty
    ''' class name gives just sParams.
    ''' </summary>
    Private Function GetDefaultParams(ByVal sClassName As String, ByVal sParams As String) As String
        Dim sDefaultParameters As String = ""
        Dim sResult As String = ""
        Dim bIgnoreLastParam As Boolean

        If sClassName.Length > 0 Then
            bIgnoreLastParam = IsIgnoreLastParam(sClassName)
            sDefaultParameters &= BuildDefaultParametersString(sClassName, bIgnoreLastParam)
        End If

        If sResult.Length > 0 AndAlso sDefaultParameters.Length > 0 Then sResult &= ","

        If sDefaultParameters.Length > 0 Then
            sResult &= sDefaultParameters
        End If

        If sResult.Length > 0 AndAlso sParams.Length > 0 Then sResult &= ","

        If sParams.Length > 0 Then
            sResult &= sParams
        End If

        Return sResult
    End Function

    ''' <summary>
    ''' Builds a comma-separated list of the plottable's fixed parameter values. It returns an empty
    ''' string when there is no factory delegate, when the class cannot be created (logged), when
    ''' the class has no parameters, or for an Alligator class other than the Eating one.
    ''' </summary>
    Private Shared Function BuildDefaultParametersString(ByVal sClassName As String, ByVal bIgnoreLast As Boolean) As String
        Dim sDefaultParameters As String = Nothing
        Dim iIndex As Integer
        Dim bMovingAverageEnvelope As Boolean
        Dim oPlottable As CPlottableBase

        If gdelCreatePlottable Is Nothing Then
            Return ""
        End If

        oPlottable = gdelCreatePlottable(sClassName)
        If oPlottable Is Nothing Then
            Log("OmniLanguage error: class name is invalid - " & sClassName)
            Return ""
        End If
        If oPlottable.NumParameters = 0 Then
            Return ""
        End If
        ' Contains is case-sensitive, so only this exact spelling of the class name is caught.
        If sClassName.Contains("CAlligator") AndAlso Not sClassName.Contains("Eating") Then
            Return ""
        End If

        ' Compares only the part after the last dot, ignoring case; a class name with no dot never
        ' sets the flag. When the flag is set, parameters 0 to 4 are skipped.
        If sClassName.LastIndexOf(".") >= 0 AndAlso _
           String.Compare(sClassName.Substring(sClassName.LastIndexOf(".") + 1), "CKBSqueeze", True) = 0 Then
            bMovingAverageEnvelope = True
        End If

        With oPlottable
            For iIndex = 0 To .NumParameters - 1
                ' Example: with NumParameters 4 and bIgnoreLast True, indices 0 to 2 are written,
                ' giving "a,b,c". With the flag set and NumParameters 8, indices 5, 6 and 7 are
                ' written, giving "f5,f6,f7".
                If iIndex <> .NumParameters - 1 OrElse Not bIgnoreLast Then
                    If iIndex >= 5 OrElse Not bMovingAverageEnvelope Then
                        ' IIf evaluates both branches and returns an Object, which Option Strict
                        ' Off converts to Boolean. A comma goes before every written value except
                        ' the first, which is index 5 with the flag set and index 0 otherwise.
                        If IIf(bMovingAverageEnvelope, iIndex > 5, iIndex > 0) Then
                            sDefaultParameters &= ","
                        End If
                        ' String parameters are wrapped in double quotes; numeric values use
                        ' ToString, which follows the current culture's number format.
                        If .ParameterType(iIndex) = enuParamType.enuParamTypeString Then
                            sDefaultParameters &= """" & .ParameterFixedValueString(iIndex) & """"
                        Else
                            sDefaultParameters &= (.ParameterFixedValue(iIndex)).ToString()
                        End If
                    End If
                End If
            Next
        End With

        Return sDefaultParameters
    End Function

    ''' <summary>
    ''' Overload for parameter values: special classes get formula text from
    ''' GetShortNameAndParamsArray with the values inserted. Other classes get the keyword short
    ''' name, looked up by the full class name including its namespace. bFullName is set only on the
    ''' special-class path.
    ''' </summary>
    Public Function GetShortNameFromClassName(ByVal sClassName As String, _
                                               ByVal afParams() As Single, _
                                               ByRef bFullName As Boolean, ByVal bLong As Boolean) As String
        Dim sNativeCodeStackInfo As String = String.Empty

        Try
            Dim sShortName As String = ""
            Dim sClassNameWithoutNamespace As String = sClassName

            If sClassName.LastIndexOf(".") >= 0 Then
                sClassNameWithoutNamespace = sClassName.Substring(sClassName.LastIndexOf(".") + 1)
            End If

            If IsSpecialCase(sClassNameWithoutNamespace, sShortName, afParams, bFullName) Then
                Return sShortName
            End If

            sShortName = GetShortName(sClassName, bLong)
            Return sShortName
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeCodeStackInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeCodeStackInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Same lookup using parameter names: special classes get formula text from GetRightFullName,
    ''' with placeholder names when asParamNames is Nothing.
    ''' </summary>
    Public Function GetShortNameFromClassName(ByVal sClassName As String, _
                                           ByVal bLong As Boolean, _
                                           ByRef bFullName As Boolean, _
                                           ByVal asParamNames() As String) As String
        Dim sNativeCodeStackInfo As String = String.Empty

        Try
            Dim sShortName As String = ""
            Dim sClassNameWithoutNamespace As String = sClassName

            If sClassName.LastIndexOf(".") >= 0 Then
                sClassNameWithoutNamespace = sClassName.Substring(sClassName.LastIndexOf(".") + 1)
            End If

            If IsSpecialCase(sClassNameWithoutNamespace, sShortName, asParamNames, bFullName) Then
                Return sShortName
            End If

            sShortName = GetShortName(sClassName, bLong)
            Return sShortName
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeCodeStackInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeCodeStackInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Scans every attribute whose trimmed class name equals the argument, ignoring case. An entry
    ''' marked for exactly the requested Longs or Shorts side returns at once; otherwise the result
    ''' is the last matching Both entry, or an empty string when nothing matches.
    ''' </summary>
    Private Function GetShortName(ByVal sClassName As String, ByVal bLong As Boolean) As String
        Dim sShortName As String = ""
        Dim iIndex As Integer
        Dim oAttributeProperty As Editor.TextEditorControl.KeywordProperty
        Dim enuShortOrLong As CProperty.enuLongsShorts

        If bLong Then
            enuShortOrLong = CProperty.enuLongsShorts.Longs
        Else
            enuShortOrLong = CProperty.enuLongsShorts.Shorts
        End If

        For iIndex = 0 To mcolVBAAttributeList.Count - 1
            oAttributeProperty = DirectCast(mcolVBAAttributeList.GetByIndex(iIndex), Editor.TextEditorControl.KeywordProperty)
            If String.Compare(oAttributeProperty.sClassName.Trim(), sClassName.Trim(), True) = 0 Then
                ' A Both entry is only remembered, so the scan goes on and a later side-specific
                ' entry can still win.
                If oAttributeProperty.enuLongOrShort = CProperty.enuLongsShorts.Both Then
                    sShortName = oAttributeProperty.sShortName
                ElseIf oAttributeProperty.enuLongOrShort = enuShortOrLong Then
                    Return oAttributeProperty.sShortName
                End If
            End If
        Next

        Return sShortName
    End Function

    ''' <summary>
    ''' Drops any namespace, trims both sides and ignores case before comparing against
    ''' masIgnorsClassNames.
    ''' </summary>
    Public Function IsIgnoreClassNames(ByVal sClassName As String) As Boolean
        Dim sNativeCodeStackInfo As String = String.Empty

        Try
            If sClassName.LastIndexOf(".") >= 0 Then
                sClassName = sClassName.Substring(sClassName.LastIndexOf(".") + 1)
            End If

            Dim iIndex As Integer
            For iIndex = 0 To masIgnorsClassNames.Length - 1
                If StrComp(sClassName.Trim(), masIgnorsClassNames(iIndex).Trim(), CompareMethod.Text) = 0 Then
                    Return True
                End If
            Next
            Return False
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeCodeStackInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeCodeStackInfo, False)
        End Try
    End Function

	''' <summary>
	''' Overload for parameter names; on a match it fills the ByRef name from GetRightFullName and
	''' returns True.
	''' </summary>
	Private Function IsSpecialCase (ByVal sClassName As String, _
								  ByRef IndiFullName As String, _
								  ByVal asParamNames() As String, _
								  ByRef bFullName As Boolean) As Boolean

		Dim iIndex As Integer
		For iIndex = 0 To masSpecialsClassNames.Length - 1
			If StrComp (sClassName.Trim (), masSpecialsClassNames (iIndex).Trim (), CompareMethod.Text) = 0 Then
				IndiFullName = GetRightFullName (sClassName, asParamNames, bFullName)
				Return True
			End If
		Next
		Return False
	End Function

	''' <summary>
	''' Overload for parameter values; on a match it fills the ByRef name from
	''' GetShortNameAndParamsArray and returns True.
	''' </summary>
	Private Function IsSpecialCase (ByVal sClassName As String, _
									ByRef sFullName As String, _
									ByVal afParams() As Single, _
									ByRef bFullName As Boolean) As Boolean

		Dim iIndex As Integer
		For iIndex = 0 To masSpecialsClassNames.Length - 1
			If StrComp (sClassName.Trim (), masSpecialsClassNames (iIndex).Trim (), CompareMethod.Text) = 0 Then
				sFullName = GetShortNameAndParamsArray (sClassName, afParams, bFullName)
				Return True
			End If
		Next
		Return False
	End Function

	''' <summary>
	''' Applies the same namespace stripping and case-insensitive trimmed comparison as
	''' IsIgnoreClassNames, against masIgnoreLastParam.
	''' </summary>
	Private Function IsIgnoreLastParam (ByVal sClassName As String) As Boolean
		If sClassName.LastIndexOf (".") >= 0 Then
			sClassName = sClassName.Substring (sClassName.LastIndexOf (".") + 1)
		End If

		Dim iIndex As Integer
		For iIndex = 0 To masIgnoreLastParam.Length - 1
			If StrComp (sClassName.Trim (), masIgnoreLastParam (iIndex).Trim (), CompareMethod.Text) = 0 Then
				Return True
			End If
		Next
		Return False
	End Function

	''' <summary>
	''' Inserts the values into fixed formula text. For example, CLinearRegressionMA with values 20
	''' and 10 gives "SMA(LinearRegressionCurve(20), 10)". afParams needs at least one element, and
	''' two for the regression and RSI cases; Single values are turned into text in the current
	''' culture.
	''' </summary>
	Private Function GetShortNameAndParamsArray (ByVal sClassName As String, _
												 ByVal afParams() As Single, _
												 ByRef bFullName As Boolean) As String
		bFullName = True

		Select Case sClassName.ToUpper
			Case "CHIGHESTVOLUME"
				Return "HighestHigh(V, " & afParams (0) & ")"
                
            Case "CLINEARREGRESSIONMA"
				Return "SMA(LinearRegressionCurve(" & afParams (0) & "), " & afParams (1) & ")"

			Case "CVOLUMEMA"
				Return "SMA(V, " & afParams (0) & ")"

			Case "CVOLUMEROC"
				Return "ROC(V, " & afParams (0) & ")"

			' CGapCounter is in masSpecialsClassNames, so this empty result with bFullName False
			' is what GetShortNameFromClassName returns for it.
			Case "CGapCounter".ToUpper
				bFullName = False
				Return "" 'used by OmniKnit only.

			Case "CMovingAverageAdaptive".ToUpper
				bFullName = False
				Return "" 'used by OmniKnit only.

			Case "CStandardErrorBands".ToUpper
				bFullName = False
				Return "" 'used by OmniKnit only.

			Case "CIndMovingAverageOfRSIIndicator".ToUpper
				Return "SMA(RSI(" & afParams (0) & "), " & afParams (1) & ")"

			' Unknown classes give an empty string with bFullName left True.
			Case Else
                Return ""
		End Select
	End Function

	''' <summary>
	''' Builds the same formula text as GetShortNameAndParamsArray, but from parameter names. For
	''' example, CVolumeMA with " Len " gives "SMA(V, Len)", and with Nothing it gives "SMA(V,
	''' Periods)". Unmatched classes return an empty string with bFullName True.
	''' </summary>
	Private Function GetRightFullName (ByVal sClassName As String, ByVal asParam() As String, ByRef bFullName As Boolean) As String
		Dim sFullName As String = ""
		bFullName = True

		Select Case sClassName.ToUpper
			Case "CHIGHESTVOLUME"
				sFullName = "HighestHigh(V, "
				' Nothing selects the placeholder names; a non-Nothing array must hold every index
				' the case reads.
				If asParam Is Nothing Then
					sFullName &= "Periods)"
				Else
					sFullName &= asParam (0).Trim () & ")"
				End If

			Case "CLINEARREGRESSIONMA"
				sFullName = "SMA(LinearRegressionCurve("
				If asParam Is Nothing Then
					sFullName &= "RegressionPeriods), MovingAveragePeriods)"
				Else
					sFullName &= asParam (0).Trim () & "), " & asParam (1).Trim () & ")"
				End If

			Case "CVOLUMEMA"
				sFullName = "SMA(V, "
				If asParam Is Nothing Then
					sFullName &= "Periods)"
				Else
					sFullName &= asParam (0).Trim () & ")"
				End If

			Case "CVOLUMEROC"
				sFullName = "ROC(V, "
				If asParam Is Nothing Then
					sFullName &= "Periods)"
				Else
					sFullName &= asParam (0).Trim () & ")"
				End If

			Case "CGapCounter".ToUpper
				bFullName = False
				Return "" 'used by OmniKnit only.

			Case "CMovingAverageAdaptive".ToUpper
				bFullName = False
				Return "" 'used by OmniKnit only.

			Case "CStandardErrorBands".ToUpper
				bFullName = False
				Return "" 'used by OmniKnit only.

            Case "CIndMovingAverageOfRSIIndicator".ToUpper
                sFullName = "SMA(RSI("
                If asParam Is Nothing Then
                    sFullName &= "RSIPeriods), MovingAveragePeriods)"
                Else
                    sFullName &= asParam(0).Trim() & "), " & asParam(1).Trim() & ")"
                End If
		End Select

		Return sFullName
	End Function

	''' <summary>
	''' Handles only CRelativeVolatilityIndex: it renames parameter 1 by appending "Periods" unless
	''' that name already contains "period" in any case. For example, "Length" becomes
	''' "LengthPeriods", and the index and new name are returned in one-element arrays. asNames must
	''' have at least two elements.
	''' </summary>
	Public Function ChangeParameterName (sClassName As String, _
											asNames () As String, _
											ByRef anIndex () As Integer, _
											ByRef asNewNames () As String) As Boolean

		Dim sNativeCodeStackInfo As String = String.Empty

		Try
			If sClassName.LastIndexOf (".") >= 0 Then
				sClassName = sClassName.Substring (sClassName.LastIndexOf (".") + 1)
			End If

			If StrComp (sClassName, "CRelativeVolatilityIndex", CompareMethod.Text) = 0 Then
				If InStr (asNames (1), "period", CompareMethod.Text) > 0 Then
					Return False
				End If
				ReDim anIndex (0)
				ReDim asNewNames (0)
				anIndex (0) = 1
				asNewNames (0) = asNames (anIndex (0)) & "Periods"

				Return True
			End If

			Return False
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeCodeStackInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeCodeStackInfo, False)
		End Try
	End Function

	''' <summary>
	''' Handles only CGapCounter: it reports parameter 4 as removed and picks the name from its
	''' value, where 0 gives "GapCounterUp", 1 gives "GapCounterDown" and 2 gives "GapCounter". Any
	''' other value still returns True but leaves sShortName as passed, and afValues needs at least
	''' five elements.
	''' </summary>
	Public Function GetShortNameByEnum (sClassName As String, _
										 bLong As Boolean, _
										 afValues () As Single, _
										 ByRef anRemomvedIndex () As Integer, _
										 ByRef sShortName As String) As Boolean
		Dim sNativeCodeStackInfo As String = String.Empty

		Try
			If sClassName.LastIndexOf (".") >= 0 Then
				sClassName = sClassName.Substring (sClassName.LastIndexOf (".") + 1)
			End If

			If StrComp (sClassName, "CGapCounter", CompareMethod.Text) = 0 Then

				ReDim anRemomvedIndex (0)
				anRemomvedIndex (0) = 4

				Select Case afValues (4)
					Case 1 : sShortName = "GapCounterDown"
					Case 0 : sShortName = "GapCounterUp"
					Case 2 : sShortName = "GapCounter"
				End Select
				Return True
			End If

			Return False
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeCodeStackInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeCodeStackInfo, False)
		End Try
	End Function

	''' <summary>
	''' For the three supported classes, converts the leading enumerated parameters into price
	''' letters and returns their indices. For example, CMovingAverageEnvelope with values 3 and 1
	''' gives asData {"C","H"} and indices {0,1}. Other classes return False with both arrays
	''' untouched.
	''' </summary>
	Public Function HasEnumerationField (sClassName As String, afvalues () As Single, _
										 ByRef asData () As String, _
										 ByRef anIndexEnumField () As Integer) As Boolean

		Dim sNativeCodeStackInfo As String = String.Empty

		Try
			If sClassName.LastIndexOf (".") >= 0 Then
				sClassName = sClassName.Substring (sClassName.LastIndexOf (".") + 1)
			End If

			Select Case sClassName.ToUpper
				Case "CMovingAverageAdaptive".ToUpper
					ReDim asData (0)
					ReDim anIndexEnumField (0)

					asData (0) = GetInputData (afvalues (0), enumClassType.CMovingAverateAdaptive)
					anIndexEnumField (0) = 0

					Return True

				Case "CMovingAverageEnvelope".ToUpper
					ReDim asData (1)
					ReDim anIndexEnumField (1)
					asData (0) = GetInputData (afvalues (0), enumClassType.CMovingAverageEnvelope)
					anIndexEnumField (0) = 0
					asData (1) = GetInputData (afvalues (1), enumClassType.CMovingAverageEnvelope)
					anIndexEnumField (1) = 1

					Return True

				Case "CStandardErrorBands".ToUpper
					ReDim asData (0)
					ReDim anIndexEnumField (0)
					asData (0) = GetInputData (afvalues (0), enumClassType.CStandardErrorbands)
					anIndexEnumField (0) = 0

					Return True

				Case Else
					Return False
			End Select
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeCodeStackInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeCodeStackInfo, False)
		End Try
	End Function

	''' <summary>
	''' Maps three filter names, ignoring case, to the names used elsewhere; any other name is
	''' returned unchanged.
	''' </summary>
	Public Function FindTheMissingFunctions (sFilterName As String) As String

		Dim sNativeCodeStackInfo As String = String.Empty

		Try
			If StrComp (sFilterName, "GA Seperation", CompareMethod.Text) = 0 Then
				Return "GA Separation"
			End If
			If StrComp (sFilterName, "Volatility Standard Deviation", CompareMethod.Text) = 0 Then
				Return "Standard Deviation"
			End If

			If StrComp (sFilterName, "Triple Exponential Average (TRIX)", CompareMethod.Text) = 0 Then
				Return "Trix"
			End If

			Return sFilterName
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeCodeStackInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeCodeStackInfo, False)
		End Try
	End Function

	''' <summary>
	''' Maps 0 to "O", 1 to "H", 2 to "L" and 3 to "C". The Single is compared with whole-number
	''' cases, so 2.5 or any out-of-range value returns Nothing.
	''' </summary>
	Private Function GetInputData (nDataType As Single, nClassType As enumClassType) As String
		Dim sData As String = Nothing

		Select Case nClassType
			Case enumClassType.CMovingAverateAdaptive
				Select Case nDataType
                    Case 3 : sData = "C"
                    Case 1 : sData = "H"
                    Case 2 : sData = "L"
                    Case 0 : sData = "O"
				End Select

			Case enumClassType.CMovingAverageEnvelope
				Select Case nDataType
                    Case 3 : sData = "C"
                    Case 1 : sData = "H"
                    Case 2 : sData = "L"
                    Case 0 : sData = "O"
				End Select

			Case enumClassType.CStandardErrorbands
				Select Case nDataType
                    Case 3 : sData = "C"
                    Case 1 : sData = "H"
                    Case 2 : sData = "L"
                    Case 0 : sData = "O"
				End Select

			Case Else
		End Select

		Return sData
	End Function

	''' <summary>
	''' Returns True as soon as one block in the category lacks the user type's bit in its exclusion
	''' mask, and False for an unknown or empty category.
	''' </summary>
	Public Function IsCategoryAvailableForUserType (ByVal sCategoryName As String, ByVal enuUserType As Enums.UserType) As Boolean

		Dim sNativeCodeStackInfo As String = String.Empty

		Try
			Dim colFormulaBuildingBlocks As SortedList
			Dim iIterator As Integer

			'If a category is available for at least one building block the user type is allowed to see the category.
			If mcolCategories.ContainsKey (sCategoryName) Then
				colFormulaBuildingBlocks = DirectCast (mcolCategories (sCategoryName), SortedList)
				For iIterator = 0 To colFormulaBuildingBlocks.Count - 1
					' Bitwise And of the mask and the user type; a nonzero result means the block
					' is hidden from that user. For example, mask 6 with type 1 gives 0, so the
					' category is available.
					If Not Convert.ToBoolean (DirectCast (colFormulaBuildingBlocks.GetByIndex (iIterator), CFormulaBuildingBlock).enuExcludedUserTypes And enuUserType) Then
						Return True
					End If
				Next
			End If

			Return False
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeCodeStackInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeCodeStackInfo, False)
		End Try
	End Function

End Class
