' Presents formula building blocks in a category combo box and a list view, taking both from the
' shared manager returned by CFormulaBuildingBlocksMgr.GetInstance. The host receives the selected
' block's text either by a double-click event or by drag-and-drop. Initialize reads column widths
' from an INI file, initializes the manager and then selects a category. LoadControl fills the
' combo first and then the list, and a combo change made outside loading reloads the list and
' raises CategoryChanged. Blocks excluded for the current user type are removed from both the list
' view and the backing sorted list, so their indexes stay in step for InsertText.
Option Explicit On 
Option Strict On

Imports EldeLin
Imports EldeLin.modLocalize

Public Class ctlFormulaBuildingBlocks
    Inherits EldeLin.ctlBase

  Public Sub New()
    InitializeComponent()
  End Sub

#Region "Declarations"

  ''' <summary>
  ''' Pixels allowed for a vertical scrollbar; GetFullListViewWidth subtracts it when
  ''' mbIsVerticalScrollbarVisible is set, and Initialize also subtracts it from the default
  ''' long-name width.
  ''' </summary>
  Private Const SCROLLBAR_WIDTH As Integer = 16
	''' <summary>
	''' Fixed margin that GetFullListViewWidth always takes off the list view width, e.g. a
	''' 300-pixel list yields 296 usable pixels without a scrollbar and 280 with one.
	''' </summary>
	Private Const EXTRA_WIDTH As Integer = 4

  'INI file entries
	Public Const INI_SECTION As String = "FormulaBuilder"
  ''' <summary>
  ''' Key names under INI_SECTION; this control reads and writes only the three width keys, and
  ''' Initialize receives the insert options as arguments rather than from these keys.
  ''' </summary>
  Public Const INI_LONGNAMES As String = "InsertLongNames"
  Public Const INI_PARAMS As String = "InsertParams"
  Public Const INI_CODEONLY As String = "InsertCodeOnly"
  Public Const INI_TOOLBOXCATEGORY As String = "ToolboxCategory"

  ''' <summary>
  ''' Width keys that Initialize reads and SaveSettings writes.
  ''' </summary>
  Friend Const INI_SHORTWIDTH As String = "ShortColumnWidth"
	Friend Const INI_LONGWIDTH As String = "LongColumnWidth"
	Friend Const INI_NAMEWIDTH As String = "NameColumnWidth"

	'Minimum column widths
  Private Const MINWIDTH_SHORTNAME As Integer = 40
	''' <summary>
	''' Floors applied by SetColumnSizes, so a column made narrower is pushed back to at least 40
	''' (short), 60 (long) or 60 (name) pixels.
	''' </summary>
	Private Const MINWIDTH_LONGNAME As Integer = 60
	Private Const MINWIDTH_NAME As Integer = 60

  ''' <summary>
  ''' Raised on a double-click and carries no block data; the text of the selection is available
  ''' through InsertText.
  ''' </summary>
  Public Event InsertSelectedBlock(ByVal sender As Object, ByVal e As System.EventArgs)
  ''' <summary>
  ''' Raised with the new combo text only after a category change has reloaded the list, and not
  ''' while mbLoadingControl is set.
  ''' </summary>
  Public Event CategoryChanged(ByVal sNewCategory As String)
	''' <summary>
	''' Filled lazily by the BuildingBlocksMgr property; go through the property, because this field
	''' is Nothing until the first access.
	''' </summary>
	Private moBuildingBlocksMgr As CFormulaBuildingBlocksMgr

  'All building blocks for the currently-selected category
  Private mcolCurrentBlocks As SortedList
  'True: insert parameters into script on drop
  Private mbInsertParameters As Boolean
  'True: insert long names into script on drop (false inserts known short names
  'if they exist)
  Private mbInsertLongNames As Boolean
  'True: insert script code only into script on drop (otherwise named formulas
  'will be inserted as formulas(name)
  Private mbInsertCodeOnly As Boolean

	''' <summary>
	''' Long-name and name widths as they stood just before SetColumnSizes last stretched them;
	''' lvBlocks_Resize restores them before refitting, and SaveSettings persists them.
	''' </summary>
	Private mnLongNameWidth As Integer
	Private mnNameWidth As Integer
  ''' <summary>
  ''' Set during Initialize so the combo's SelectedIndexChanged handler neither reloads the list nor
  ''' raises CategoryChanged while the control is being built.
  ''' </summary>
  Private mbLoadingControl As Boolean
	''' <summary>
	''' Set while SetColumnSizes changes widths, so the ColumnResized handler does not call back
	''' into it.
	''' </summary>
	Private mbSuspendColumnResizeEvent As Boolean

	'True: list vertical scrollbar visible
	Private mbIsVerticalScrollbarVisible As Boolean

  ''' <summary>
  ''' Filters both the categories (LoadCategories) and the individual blocks (LoadBuildingBlocks),
  ''' so it must be set before a load, as Initialize does.
  ''' </summary>
  Private mnUserType As Editor.Enums.UserType

#End Region

#Region "Properties"

	''' <summary>
	''' The first access asks GetInstance for the shared manager, and later accesses return the
	''' cached reference.
	''' </summary>
	Public ReadOnly Property BuildingBlocksMgr() As CFormulaBuildingBlocksMgr
		Get
			Dim sProcName As String = "BuildingBlocksMgr() As CFormulaBuildingBlocksMgr"

			Dim sTraceInfo As String = String.Empty

			Try

				'get the FormulaBuildingBlocksMgr singleton if we haven't already -
        'need to use mutator in this case because more than one source code file
        'uses this object
        If moBuildingBlocksMgr Is Nothing Then
          moBuildingBlocksMgr = CFormulaBuildingBlocksMgr.GetInstance()
        End If
        Return moBuildingBlocksMgr

			Catch oEx As System.Exception
				If EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sTraceInfo) Then
					modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & Constants.vbNewLine & Constants.vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & Constants.vbNewLine & sTraceInfo, False)
				End If
			End Try

		End Get
	End Property

  'Return text corresponding to the selected building block
  Public ReadOnly Property InsertText() As String
    Get
      Dim sProcName As String = "InsertText() As String"

      Dim sTraceInfo As String = String.Empty

      Try

        Dim sText As String = ""

        ' OrElse short-circuits, so SelectedIndices(0) is read only when a row is selected; the
        ' second test covers a list view index with no matching entry in mcolCurrentBlocks, and
        ' both cases return an empty string.
        If lvBlocks.SelectedIndices.Count = 0 OrElse lvBlocks.SelectedIndices(0) > mcolCurrentBlocks.Count - 1 Then Return ""

        ' The list view index is used directly as the sorted-list index, which holds because
        ' LoadBuildingBlocks builds rows and removes excluded blocks in the same order; the three
        ' insert options decide the form of the returned text.
        sText = DirectCast(mcolCurrentBlocks.GetByIndex(lvBlocks.SelectedIndices(0)), CFormulaBuildingBlock).GetBlockText(Me.InsertLongNames, Me.InsertParameters, Me.InsertCodeOnly, False)

        'KLUDGE - had to add this because a Type Mismatch error was evidently occurring during
        'formula insertion - this seems to take care of that problem, but I can't figure
        'out why an error like the one with formula library items would be affecting this
        If sText Is Nothing Then sText = ""

        Return sText

      Catch oEx As System.Exception
        If EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sTraceInfo) Then
          modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & Constants.vbNewLine & Constants.vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & Constants.vbNewLine & sTraceInfo, False)
        End If
      End Try
    End Get
  End Property

  'True: insert parameters into script on drop
	Public Property InsertParameters() As Boolean
		Get
			Dim sProcName As String = "InsertParameters() As Boolean"

			Dim sTraceInfo As String = String.Empty

			Try

				Return mbInsertParameters

			Catch oEx As System.Exception
				If EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sTraceInfo) Then
					modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & Constants.vbNewLine & Constants.vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & Constants.vbNewLine & sTraceInfo, False)
				End If
			End Try

		End Get
    Set(ByVal value As Boolean)
      Me.mbInsertParameters = value
    End Set
	End Property

  'True: insert long names into script on drop (false inserts known short names
  'if they exist)
  Public Property InsertLongNames() As Boolean
    Get
      Dim sProcName As String = "InsertLongNames() As Boolean"

      Dim sTraceInfo As String = String.Empty

      Try

        Return mbInsertLongNames

      Catch oEx As System.Exception
        If EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sTraceInfo) Then
          modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & Constants.vbNewLine & Constants.vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & Constants.vbNewLine & sTraceInfo, False)
        End If
      End Try
    End Get
    Set(ByVal value As Boolean)
      Me.mbInsertLongNames = value
    End Set
  End Property

  'True: insert script code only into script on drop (otherwise named formulas
  'will be inserted as formulas(name)
  Public Property InsertCodeOnly() As Boolean
    Get
      Dim sProcName As String = "InsertCodeOnly() As Boolean"

      Dim sTraceInfo As String = String.Empty

      Try

        Return mbInsertCodeOnly

      Catch oEx As System.Exception
        If EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sTraceInfo) Then
          modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & Constants.vbNewLine & Constants.vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & Constants.vbNewLine & sTraceInfo, False)
        End If
      End Try
    End Get
    Set(ByVal value As Boolean)
      Me.mbInsertCodeOnly = value
    End Set
  End Property

  ''' <summary>
  ''' Reads the combo text, so CheckColumnSettings chooses the layout from what the combo shows, not
  ''' from the category name passed to LoadBuildingBlocks.
  ''' </summary>
  Public ReadOnly Property Category() As String
    Get
      Dim sProcName As String = "Category() As String"

      Dim sTraceInfo As String = String.Empty

      Try

        Return cboCategories.Text

      Catch oEx As System.Exception
        If EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sTraceInfo) Then
          modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & Constants.vbNewLine & Constants.vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & Constants.vbNewLine & sTraceInfo, False)
        End If
      End Try
    End Get
  End Property

  Public Property UserType() As Editor.Enums.UserType
    Get
      Dim sProcName As String = "UserType() As Editor.Enums.UserType"

      Dim sTraceInfo As String = String.Empty

      Try

        Return mnUserType

      Catch oEx As System.Exception
        If EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sTraceInfo) Then
          modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & Constants.vbNewLine & Constants.vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & Constants.vbNewLine & sTraceInfo, False)
        End If
      End Try
    End Get
    Set(ByVal value As Editor.Enums.UserType)
      Me.mnUserType = value
    End Set
  End Property

#End Region

#Region "Methods"


  ''' <summary>
  ''' Shorthand overload that starts on the "All" category and asks the manager to add operators,
  ''' language keywords, price data and named formulas.
  ''' </summary>
  Public Sub Initialize(ByVal bInsertLongNames As Boolean, ByVal bInsertParams As Boolean, ByVal sIniPath As String, ByVal enuUserType As Editor.Enums.UserType)
    Dim sProcName As String = "Initialize"

    Dim sTraceInfo As String = String.Empty

    Try

      Call Initialize("All", bInsertLongNames, bInsertParams, sIniPath, True, True, True, True, enuUserType)

    Catch oEx As System.Exception
      If EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sTraceInfo) Then
        modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & Constants.vbNewLine & Constants.vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & Constants.vbNewLine & sTraceInfo, False)
      End If
    End Try

  End Sub

  'Initialization - set category to default, initialize building blocks
  Public Sub Initialize(ByVal sDefaultCategory As String, ByVal bInsertLongNames As Boolean, ByVal bInsertParams As Boolean, ByVal sIniPath As String, _
                        ByVal bAddOperators As Boolean, ByVal bAddLanguageKeywords As Boolean, _
                        ByVal bAddPriceData As Boolean, ByVal bAddNamedFormulas As Boolean, _
                        ByVal enuUserType As Editor.Enums.UserType)
		Dim sProcName As String = "Initialize"

		Dim sTraceInfo As String = String.Empty

		Try

      ' Opened once for the three width reads and disposed after loading completes.
      Dim oIni As New OSUtility.CIni(sIniPath, "INI")


      ' Suppresses the combo handler, so the SetCategory call below loads the list once, through
      ' LoadControl, without raising CategoryChanged.
      mbLoadingControl = True
      Me.UserType = enuUserType
      mbInsertLongNames = bInsertLongNames
      mbInsertParameters = bInsertParams
      'set initial column widths
      colShortName.Width = oIni.LoadData(INI_SECTION, INI_SHORTWIDTH, 70)
      ' Short name defaults to 70, and the long-name default fills what remains after the short
      ' column and a scrollbar allowance. For example, a 400-pixel list gives 396 - 70 - 16 = 310.
      ' Saved INI values take precedence over these defaults.
      colLongName.Width = oIni.LoadData(INI_SECTION, INI_LONGWIDTH, Me.GetFullListViewWidth() - colShortName.Width - SCROLLBAR_WIDTH)
      ' Name column defaults to 190 when no saved width exists.
      colName.Width = oIni.LoadData(INI_SECTION, INI_NAMEWIDTH, 190)

      ' The manager must be initialized before SetCategory, because LoadCategories enumerates its
      ' categories.
      Me.BuildingBlocksMgr.Initialize(bAddOperators, bAddLanguageKeywords, bAddPriceData, bAddNamedFormulas)

      ' The result, which reports whether the default category was available, is not checked here.
      Me.SetCategory(sDefaultCategory)
      mbLoadingControl = False
      oIni.Dispose()

		Catch oEx As System.Exception
			If EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sTraceInfo) Then
				modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & Constants.vbNewLine & Constants.vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & Constants.vbNewLine & sTraceInfo, False)
			End If
		End Try

  End Sub

  ''' <summary>
  ''' Saves the live short-name width but the cached long-name and name widths, that is, the widths
  ''' before the last automatic stretch in SetColumnSizes.
  ''' </summary>
  Public Sub SaveSettings(ByVal sIniPath As String)
    Dim sProcName As String = "SaveSettings"

    Dim sTraceInfo As String = String.Empty

    Try
      Dim oIni As New OSUtility.CIni(sIniPath, "INI")

      oIni.SaveData(INI_SECTION, INI_SHORTWIDTH, colShortName.Width)
      oIni.SaveData(INI_SECTION, INI_LONGWIDTH, mnLongNameWidth)
      oIni.SaveData(INI_SECTION, INI_NAMEWIDTH, mnNameWidth)
      oIni.Dispose()

    Catch oEx As System.Exception
      If EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sTraceInfo) Then
        modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & Constants.vbNewLine & Constants.vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & Constants.vbNewLine & sTraceInfo, False)
      End If
    End Try

  End Sub

  'Set control to specified category type
  Public Function SetCategory(ByVal sCategoryName As String) As Boolean
    Dim sProcName As String = "SetCategory"

    Dim sTraceInfo As String = String.Empty

    Try

      ' True only when the named category was among those available to the user type and the list
      ' then loaded.
      Return LoadControl(sCategoryName)

    Catch oEx As System.Exception
      If EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sTraceInfo) Then
        modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & Constants.vbNewLine & Constants.vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & Constants.vbNewLine & sTraceInfo, False)
      End If
    End Try
  End Function

  Public Function LoadControl(ByVal sCategoryName As String) As Boolean
    ' Uses And rather than AndAlso, so the list is always loaded from the combo's selected text
    ' even when the requested category was missing. Outside Initialize, the selection change made
    ' by LoadCategories can also reload the list through the combo handler, so the list may load
    ' twice.
    Dim sProcName As String = "LoadControl"

    Dim sTraceInfo As String = String.Empty

    Try

      'load categories combo box and list view
      Return Me.LoadCategories(sCategoryName) And Me.LoadBuildingBlocks(cboCategories.Text)

    Catch oEx As System.Exception
      If EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sTraceInfo) Then
        modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & Constants.vbNewLine & Constants.vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & Constants.vbNewLine & sTraceInfo, False)
      End If
    End Try
  End Function

  'Fill categories combo box
  Private Function LoadCategories(ByVal sDefaultCategory As String) As Boolean

			' Categories are added in the manager's order, skipping any not available to the user
			' type. The default is matched case-sensitively; when it is missing, index 0 (the
			' first available category) is selected, and when the combo ends up empty nothing is
			' selected.
			Dim sCategory As String
      Dim bFoundDefault As Boolean
      Dim nDefaultIndex As Integer = 0

      cboCategories.Items.Clear()
			For Each sCategory In BuildingBlocksMgr.Categories
        If BuildingBlocksMgr.IsCategoryAvailableForUserType(sCategory, UserType) Then
          cboCategories.Items.Add(sCategory)
          'set the default category
          If String.Compare(sDefaultCategory, sCategory) = 0 Then
            'the CategoryChanged handler will automatically call LoadBuildingBlocks
            bFoundDefault = True
            ' Index within the filtered combo items, not within the manager's category list.
            nDefaultIndex = cboCategories.Items.Count - 1
          End If
        End If
			Next sCategory

      'NOTE: setting the selected index of the category combo in Initialize
      'causes LoadBuildingBlocks to be called again, so we check to make sure
      'this is necessary (was the default category found?)
      If cboCategories.Items.Count > nDefaultIndex Then
        ' Skipped only when the combo is empty; outside loading, this selection runs the
        ' SelectedIndexChanged handler whenever it changes the selected index.
        cboCategories.SelectedIndex = nDefaultIndex
      End If

      ' False tells the caller that the requested category was unavailable and a fallback was
      ' selected.
      Return bFoundDefault

	End Function

	Public Function LoadBuildingBlocks(ByVal sCategoryName As String) As Boolean
    Dim sProcName As String = "LoadBuildingBlocks"

    Dim sTraceInfo As String = String.Empty

    Try

      Dim oBlock As CFormulaBuildingBlock

      ' Layout is suspended while rows are rebuilt, then resumed once the scrollbar state has been
      ' recorded.
      lvBlocks.SuspendLayout()

      ' Columns are switched to match the combo's current category before any rows are added.
      Call Me.CheckColumnSettings()

      'load selected blocks into list
      mcolCurrentBlocks = BuildingBlocksMgr.GetBlockCollection(sCategoryName)
      ' When the manager returns Nothing for the name, the "All" collection is shown instead.
      If mcolCurrentBlocks Is Nothing Then
        mcolCurrentBlocks = BuildingBlocksMgr.GetBlockCollection("All")
      End If
      lvBlocks.Items.Clear()
      ' Walks backwards so RemoveAt never shifts an entry that is still to be visited, and inserts
      ' each row at position 0 so the list view ends in the sorted list's order. For example, with
      ' three blocks where the middle one is excluded, the rows become block 0 then block 2, and
      ' the sorted list keeps exactly those two.
      For nIndex As Integer = mcolCurrentBlocks.Count - 1 To 0 Step -1
        oBlock = DirectCast(mcolCurrentBlocks.GetByIndex(nIndex), CFormulaBuildingBlock)

        ' Exclusion is tested bitwise: any bit shared by enuExcludedUserTypes and UserType gives a
        ' non-zero value and drops the block, e.g. 6 And 2 = 2 excludes, while 4 And 2 = 0 keeps.
        If Not Convert.ToBoolean(oBlock.enuExcludedUserTypes And Me.UserType) Then
          ' Row text is the short name, followed by sub-items for the long name and then the short
          ' name again.
          With lvBlocks.Items.Insert(0, oBlock.ShortName)
            .SubItems.Add(oBlock.LongName)
            .SubItems.Add(oBlock.ShortName)
          End With
        Else
          ' Removing the block keeps mcolCurrentBlocks index-aligned with lvBlocks, which
          ' InsertText relies on.
          mcolCurrentBlocks.RemoveAt(nIndex)
        End If
      Next nIndex

      'check this setting for horizontal scrollbar potential resize problems
      mbIsVerticalScrollbarVisible = Me.lvBlocks.IsScrollbarVisible(True)
      ' The scrollbar state recorded just above is what GetFullListViewWidth uses in every refit
      ' until the next load.
      lvBlocks.ResumeLayout()

      Return True

    Catch oEx As System.Exception
      If EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sTraceInfo) Then
        modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & Constants.vbNewLine & Constants.vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & Constants.vbNewLine & sTraceInfo, False)
      End If
    End Try
  End Function

  'Set column width based on category
  Public Sub CheckColumnSettings()
    ' Single-column layout applies to Criteria Library (matched case-sensitively) and to
    ' OmniLanguage, Plotting, VB.Net and Signals (matched ignoring case); every other category
    ' shows the short and long columns.
    Dim sProcName As String = "CheckColumnSettings"

    Dim sTraceInfo As String = String.Empty

    Try

      'call appropriate routine depending on selected category - this category
      'only displays one column
      CheckColumnSettings(String.Compare(Me.Category, "Criteria Library") = 0 OrElse StrComp(Me.Category, "OmniLanguage", CompareMethod.Text) = 0 OrElse StrComp(Me.Category, "Plotting", CompareMethod.Text) = 0 OrElse StrComp(Me.Category, "VB.Net", CompareMethod.Text) = 0 OrElse StrComp(Me.Category, "Signals", CompareMethod.Text) = 0)

    Catch oEx As System.Exception
      If EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sTraceInfo) Then
        modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & Constants.vbNewLine & Constants.vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & Constants.vbNewLine & sTraceInfo, False)
      End If
    End Try
  End Sub

	'Set column width based on passed type
	Public Sub CheckColumnSettings(ByVal bSingleColumn As Boolean)
    Dim sProcName As String = "CheckColumnSettings"

    Dim sTraceInfo As String = String.Empty

    Try

      'if the control contains either all three columns or the single Name column
      'it needs to be revised (the former case occurs when the object is initialized)
      Dim oTempCollection As ListView.ColumnHeaderCollection = lvBlocks.Columns
      ' Headers are added or removed only when needed, so repeated calls leave either colName
      ' alone or the short and long columns without colName.
      If bSingleColumn Then
        'short & long visible - make them disappear, add name
        'Name is a special case - it shows the full name of a block instead
        'of just the short or long name. Therefore, it must be manually set 
        'when it appears. This should therefore occur infrequently (currently 
        'only when the user is viewing Criteria or Library items)
        If oTempCollection.Contains(colShortName) Then oTempCollection.Remove(colShortName)
        If oTempCollection.Contains(colLongName) Then oTempCollection.Remove(colLongName)
        If Not oTempCollection.Contains(colName) Then oTempCollection.Add(colName)
      Else
        'short & long not visible - add them in, make Name disappear
        If Not oTempCollection.Contains(colShortName) Then oTempCollection.Add(colShortName)
        If Not oTempCollection.Contains(colLongName) Then oTempCollection.Add(colLongName)
        If oTempCollection.Contains(colName) Then oTempCollection.Remove(colName)
      End If
      ' Widths are refitted to the usable list width after the column set changes.
      Call Me.SetColumnSizes(bSingleColumn)
      oTempCollection = Nothing

    Catch oEx As System.Exception
      If EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sTraceInfo) Then
        modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & Constants.vbNewLine & Constants.vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & Constants.vbNewLine & sTraceInfo, False)
      End If
    End Try

  End Sub

	'Set appropriate width of the columns
	Private Function SetColumnSizes(ByVal bSingleColumn As Boolean) As Boolean

		' Widths are read from the header objects whether or not they are currently in the list
		' view, so hidden columns are refitted too.
		Dim nListViewWidth As Integer = Me.GetFullListViewWidth()
		Dim nShortWidth As Integer = Me.colShortName.Width
		Dim nLongWidth As Integer = Me.colLongName.Width
		Dim nNameWidth As Integer = Me.colName.Width

    ' Keeps lvBlocks_ColumnsResized from re-entering this method while widths are being assigned.
    mbSuspendColumnResizeEvent = True

			' Snapshots the width before it is stretched, so lvBlocks_Resize and SaveSettings use
			' the width the column had rather than the fitted one.
			Me.mnNameWidth = Me.colName.Width		'Can't get the value from columnheader during column resize
			' Name grows to at least the usable list width and at least 60 pixels, but never
			' shrinks here; e.g. 296 usable with a 190-wide column gives 296.
			Me.colName.Width = System.Math.Max(System.Math.Max(nListViewWidth, Me.colName.Width), MINWIDTH_NAME)
			'Ensure shortname column has indicated minimum width
			Me.colShortName.Width = System.Math.Max(Me.colShortName.Width, MINWIDTH_SHORTNAME)
      'Let longname column overflow if need be, but ensure it has indicated minimum width
			Me.mnLongNameWidth = Me.colLongName.Width   'Can't get the value from columnheader during column resize
			' Long name fills what the short column leaves, never below 60 and never narrower than
			' it already is; e.g. usable 296, short 70 and long 150 give max(60, max(226, 150)) =
			' 226.
			Me.colLongName.Width = System.Math.Max(MINWIDTH_LONGNAME, System.Math.Max(nListViewWidth - Me.colShortName.Width, Me.colLongName.Width))

    mbSuspendColumnResizeEvent = False

    Return False

  End Function

	''' <summary>
	''' Usable width is the list view width less EXTRA_WIDTH, and less SCROLLBAR_WIDTH too when the
	''' last load found a vertical scrollbar.
	''' </summary>
	Private Function GetFullListViewWidth() As Integer
    Return CInt(IIf(mbIsVerticalScrollbarVisible, Me.lvBlocks.Width - EXTRA_WIDTH - SCROLLBAR_WIDTH, Me.lvBlocks.Width - EXTRA_WIDTH))
	End Function

	'Dynamically add building blocks
	Public Function AddBuildingBlocks(ByRef colFormulaBuildingBlocks As SortedList) As Boolean
		' Hands the new blocks to the manager, then rebuilds the combo and the list, trying to
		' keep the category currently shown.
		Dim sProcName As String = "AddBuildingBlocks"

		Dim sTraceInfo As String = String.Empty

		Try

      Call BuildingBlocksMgr.AddBuildingBlocks(colFormulaBuildingBlocks)
			Call LoadControl(Me.cboCategories.Text)

		Catch oEx As System.Exception
			If EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sTraceInfo) Then
				modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & Constants.vbNewLine & Constants.vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & Constants.vbNewLine & sTraceInfo, False)
			End If
		End Try
	End Function

	Public Function ReloadBuildingBlocks() As Boolean
		Dim sProcName As String = "ReloadBuildingBlocks"

		Dim sTraceInfo As String = String.Empty

		Try

      ' Reinitializes the manager for any script type and returns to the All category;
      ' mbLoadingControl is not set here, so the combo change may also reload the list and raise
      ' CategoryChanged.
      Call BuildingBlocksMgr.Initialize(enumVBAScriptType.enuAny)
			Call LoadControl("All")

		Catch oEx As System.Exception
      If EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sTraceInfo) Then
        modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & Constants.vbNewLine & Constants.vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & Constants.vbNewLine & sTraceInfo, False)
      End If
		End Try

	End Function

#End Region

#Region "Event Handlers"

	Private Sub lvBlocks_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvBlocks.DoubleClick
		Dim sProcName As String = "lvBlocks_DoubleClick"

		Dim sTraceInfo As String = String.Empty

		Try

		  ' Event handlers pass True as the last LogError argument, whereas the methods above pass
		  ' False.
		  RaiseEvent InsertSelectedBlock(Me, New System.EventArgs)

		Catch oEx As System.Exception
      If EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sTraceInfo) Then
        modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & Constants.vbNewLine & Constants.vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & Constants.vbNewLine & sTraceInfo, True)
      End If
		End Try

	End Sub

  'Initiate dragging operation when dragging begins
	Private Sub lvBlocks_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles lvBlocks.ItemDrag
		Dim sProcName As String = "lvBlocks_ItemDrag"

		Dim sTraceInfo As String = String.Empty

		Try

			' Drags the selection's text as a plain string with Copy as the only allowed effect;
			' with no selection, an empty string is dragged.
			lvBlocks.DoDragDrop(Me.InsertText, System.Windows.Forms.DragDropEffects.Copy)

		Catch oEx As System.Exception
      If EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sTraceInfo) Then
        modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & Constants.vbNewLine & Constants.vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & Constants.vbNewLine & sTraceInfo, True)
      End If
		End Try
	End Sub

  'When the category changes, load the building blocks belonging to that category
  Private Sub cboCategories_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboCategories.SelectedIndexChanged
    Dim sProcName As String = "cboCategories_SelectedIndexChanged"

    Dim sTraceInfo As String = String.Empty

    Try

      ' Ignored while Initialize runs, because SetCategory already loads the list there.
      If mbLoadingControl Then
        Exit Sub
      Else
        ' The list is reloaded before CategoryChanged is raised, so handlers already see the new
        ' blocks through InsertText.
        Call Me.LoadBuildingBlocks(cboCategories.Text)
        RaiseEvent CategoryChanged(cboCategories.Text)
      End If

    Catch oEx As System.Exception
      If EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sTraceInfo) Then
        modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & Constants.vbNewLine & Constants.vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & Constants.vbNewLine & sTraceInfo, True)
      End If
    End Try
  End Sub

  Private Sub lvBlocks_ColumnsResized(ByVal sender As Object, ByVal e As EldeLin.ColumnSizeEventArgs) Handles lvBlocks.ColumnResized
		Dim sProcName As String = "lvBlocks_ColumnsResized"

		Dim sTraceInfo As String = String.Empty

    Try

      ' A resize by the user is followed by a refit that reapplies the minimum and fill widths,
      ' after which the event is marked cancelled.
      If mbSuspendColumnResizeEvent = False Then
  			' The single-column case is decided by whether colName is currently in the list view.
  			SetColumnSizes(Me.lvBlocks.Columns.Contains(Me.colName))
        e.Cancel = True
      End If

		Catch oEx As System.Exception
			If EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sTraceInfo) Then
        modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & Constants.vbNewLine & Constants.vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & Constants.vbNewLine & sTraceInfo, True)
			End If
		End Try
	End Sub

  Private Sub lvBlocks_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvBlocks.Resize
    Dim sProcName As String = "lvBlocks_Resize"

    Dim sTraceInfo As String = String.Empty

    Try

      Me.lvBlocks.SuspendLayout()
      ' Restores the pre-stretch widths first, because SetColumnSizes only ever widens; without
      ' this step, columns fitted to a wider list would keep that width after the list shrinks.
      colLongName.Width = mnLongNameWidth
      colName.Width = mnNameWidth
      Me.SetColumnSizes(Me.lvBlocks.Columns.Contains(Me.colName))
      Me.lvBlocks.ResumeLayout()

    Catch oEx As System.Exception
      If EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sTraceInfo) Then
        modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & Constants.vbNewLine & Constants.vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & Constants.vbNewLine & sTraceInfo, True)
      End If
    End Try
  End Sub
#End Region

  Protected Overrides Sub TranslateForm()
    ' Header captions are passed through TL so they follow the current language.
    colShortName.Text = TL("Short Name")
    colLongName.Text = TL("Long Name")
    colName.Text = TL("Name")
  End Sub

End Class
