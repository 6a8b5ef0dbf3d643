' Holds the state and control references for the ctlLanraFen user control, which is exposed to COM
' through fixed class, interface and event identifiers. The state includes the current folder and
' list tree nodes, splitter sizing values, busy and suspension flags, timeframe and pattern
' settings, and the WithEvents references to its WinForms controls and context menus. Two private
' window message codes are built on WM_APP, and PostMessage from user32 is declared so these
' messages can be queued to a window handle instead of being handled at once.
Option Strict Off
Option Explicit On

Imports OSUtility.OSEnums
Imports ICSharpCode.SharpZipLib.Zip
Imports ICSharpCode.SharpZipLib.Core
Imports System.Windows.Forms
Imports VB = Microsoft.VisualBasic
Imports Microsoft.Win32
Imports System

<ComClass("5D35C6A5-0A76-42CE-9490-FE8E23F83D47", "4BB2F482-5468-427A-BDDB-FB1E58DE7DEE", "57D4B780-2FE8-4436-8456-DC07FFC813C5")>
Partial Public Class ctlLanraFen
    Inherits EldeLin.ctlVB6UserControlBase

#Region "Events"
#End Region

    ''' <summary>
    ''' Dynamic string array that stays Nothing until it is assigned or ReDim'd, so reading its
    ''' bounds before then throws. Friend gives the rest of the assembly access.
    ''' </summary>
    Friend msLanguageDll() As String

    ''' <summary>
    ''' Windows reserves message numbers from WM_APP (&amp;H8000) up to &amp;HBFFF for an
    ''' application's own use, so codes built on it do not collide with system messages.
    ''' </summary>
    Private Const WM_APP As Integer = &H8000
    ''' <summary>
    ''' WM_APP + 1 gives &amp;H8001 (32769). It differs from OS_ADDNEW_LIST (&amp;H8002), so
    ''' whatever receives a posted message can tell the two requests apart by wMsg alone.
    ''' </summary>
    Private Const OS_RENAME_LIST As Integer = WM_APP + 1
    Private Const OS_ADDNEW_LIST As Integer = WM_APP + 2
    ''' <summary>
    ''' String that starts as Nothing, so any comparison against it must treat Nothing as "no saved
    ''' value".
    ''' </summary>
    Private msSortCriteriaBeforeEdit As String

    ''' <summary>
    ''' Both node references start as Nothing and are only as valid as their last assignment; a node
    ''' removed from the tree can still be held here.
    ''' </summary>
    Private mnodCurrentFolderNode As System.Windows.Forms.TreeNode
    Private mnodCurrentListNode As System.Windows.Forms.TreeNode

    'Support for Fundamental Sorting
    Private masFundamentalFields As System.Collections.ArrayList

    ''' <summary>
    ''' Kept together with mdblTreeViewWidthProportion below. The integer is a floor in pixels and
    ''' the double is a fraction of the width, and both are 0 until set.
    ''' </summary>
    Private mnTreeViewMinWidth As Integer 'this is the minimum width for the TreeView when
    Private mdblTreeViewWidthProportion As Double
    Private mnTabListDefinitionMinWidth As Integer 'the tab control should not be displayed at a
    Private mdblTabCriteriaWidthProportion As Double
    ''' <summary>
    ''' Every Boolean flag here starts False in a new instance. Until code sets them, the control
    ''' counts as not initialized, not processing, not positioned, and with no suspensions or list
    ''' changes pending.
    ''' </summary>
    Private mbCriteriaRuleUpdating As Boolean
    Private mbIsInitialized As Boolean
    Private mbIsProcessing As Boolean
    Private mbSuspendSetSelectedList As Boolean
    Private mbSuspendTreeViewMouseMove As Boolean
    Private mbPositionInitialized As Boolean
    Private mbUserListsChanged As Boolean
    ''' <summary>
    ''' Declared without New, so the list is Nothing until it is created, and calling Add or Count
    ''' before then raises a NullReferenceException.
    ''' </summary>
    Private moListTimeframes As System.Collections.Generic.List(Of OSUtility.CPeriod)
    ''' <summary>
    ''' Array of pattern settings that stays Nothing until it is sized with ReDim or assigned.
    ''' </summary>
    Private matPatterns() As CPatternSettings

    'This variable keeps track of any timeframe that is selected for the current
    'list.  The ctlRangeFinder is not involved.
    Private moSelectedTimeframe As OSUtility.CPeriod

    ''' <summary>
    ''' An enum field starts at its zero value, so the filter in effect before assignment is
    ''' whichever member equals 0.
    ''' </summary>
    Private mnTimeframeFilter As enuTimeframeFilter 'Filter applied to range finder based on selected trading venue
    Private mbStrictTimeframeFilter As Boolean 'Filters timeframes to text selection instead of greater than or equal
    ''' <summary>
    ''' Created together with the instance, so it can be used at once without a Nothing check.
    ''' StringCollection keeps duplicates, so adding the same field name twice stores it twice.
    ''' </summary>
    Private mcolIgnoreFundFields As New System.Collections.Specialized.StringCollection
    Private mbVisible As Boolean

    ''' <summary>
    ''' WithEvents lets methods attach through Handles clauses. Assigning a different control to one
    ''' of these fields moves those handlers to the new instance and detaches them from the old one.
    ''' </summary>
    Friend WithEvents mnuList_RestoreOTListsManual As System.Windows.Forms.MenuItem
    Friend WithEvents mnuList_RestoreOTListsAuto As System.Windows.Forms.MenuItem
    Friend WithEvents fraUpdateInterval As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents upDownUpdateIntervalSeconds1 As System.Windows.Forms.NumericUpDown
    Friend WithEvents grpStartLists As System.Windows.Forms.GroupBox
    Friend WithEvents lvStartLists As System.Windows.Forms.ListView
    Friend WithEvents colListName As System.Windows.Forms.ColumnHeader
    Friend WithEvents colStartCount As System.Windows.Forms.ColumnHeader
    Friend WithEvents cmdAddStartList As System.Windows.Forms.Button
    Friend WithEvents cmdDeleteStartList As System.Windows.Forms.Button
    Friend WithEvents lblUpdateMinute As System.Windows.Forms.Label
    Friend WithEvents upDownUpdateIntervalMinutes As System.Windows.Forms.NumericUpDown
    Friend WithEvents btnApplyUpdateFrequency As System.Windows.Forms.Button
    Friend WithEvents cmdScanNow As System.Windows.Forms.Button
    Friend WithEvents optAutomaticListUpdate As System.Windows.Forms.RadioButton
    Friend WithEvents optDontUpdateAutomatically As System.Windows.Forms.RadioButton
    ''' <summary>
    ''' Starts False. It lets change handlers tell a value that code has just written apart from a
    ''' user edit, as long as it is set before such writes and cleared after them.
    ''' </summary>
    Private mbUISetFromCode As Boolean
    Friend WithEvents mnulist_AddPairTrader As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFolder_AddPairTrader As System.Windows.Forms.MenuItem
    Friend WithEvents mnuList_DeleteList As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSortFundamentals As System.Windows.Forms.ContextMenu
    Friend WithEvents pnlCriteriaRules As System.Windows.Forms.Panel
    Friend WithEvents grpCriteriaRules As System.Windows.Forms.GroupBox
    Friend WithEvents ctlLibrary As OSUtility.ctlDropDownButton
    Friend WithEvents cmdAddPatternCriteria As System.Windows.Forms.Button
    Friend WithEvents cmdAddTechRule As System.Windows.Forms.Button
    Friend WithEvents cmdAddFundRule As System.Windows.Forms.Button
    Friend WithEvents lblNewRule As System.Windows.Forms.Label
    Friend WithEvents cmdDeleteRule As System.Windows.Forms.Button
    Friend WithEvents cmdMoveCriteriaUp As System.Windows.Forms.Button
    Friend WithEvents cmdMoveCriteriaDown As System.Windows.Forms.Button
    Friend WithEvents lvCriteriaRules As System.Windows.Forms.ListView
    Friend WithEvents colRuleText As System.Windows.Forms.ColumnHeader
    Friend WithEvents colSymbol As System.Windows.Forms.ColumnHeader
    Friend WithEvents colTimeframe As System.Windows.Forms.ColumnHeader
    Friend WithEvents colCount As System.Windows.Forms.ColumnHeader
    Friend WithEvents cmdEditRule As System.Windows.Forms.Button
    Friend WithEvents pnlSortValue As System.Windows.Forms.Panel
    Friend WithEvents grpSortValue As System.Windows.Forms.GroupBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lblEditorSize As System.Windows.Forms.Label
    Friend WithEvents numTopMembers As System.Windows.Forms.NumericUpDown
    Friend WithEvents cmbSortOrder As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cmdSortFundamental As System.Windows.Forms.Button
    Friend WithEvents cmdApplySort As System.Windows.Forms.Button
    Friend WithEvents cmdSortTechnical As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents cmdClear As System.Windows.Forms.Button
    Friend WithEvents cmdReset As System.Windows.Forms.Button
    ''' <summary>
    ''' Nothing until a Mutex is created. A Mutex belongs to the thread that acquires it, so release
    ''' must happen on that same thread, and a wait can report an abandoned mutex.
    ''' </summary>
    Private moOmniScanUILock As System.Threading.Mutex
    ''' <summary>
    ''' Container for designer-created components. Disposing it disposes every component that was
    ''' added to it.
    ''' </summary>
    Private components As System.ComponentModel.IContainer
    ''' <summary>
    ''' The range finder is separate from moSelectedTimeframe, which tracks the list's chosen
    ''' timeframe on its own.
    ''' </summary>
    Friend WithEvents ctlRangeFinder As ctlRangeFinder
    Friend WithEvents pnlListDefinition As System.Windows.Forms.Panel
    Friend WithEvents splListSplitter As System.Windows.Forms.Splitter
    Friend WithEvents mnuStartLists As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuCriteriaRules As System.Windows.Forms.ContextMenu
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAddCriteriaRule As System.Windows.Forms.MenuItem
    Friend WithEvents mnuDeleteCriteriaRule As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMoveCriteriaRuleUp As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMoveCriteriaRuleDown As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAddStartList As System.Windows.Forms.MenuItem
    Friend WithEvents mnuDeleteStartList As System.Windows.Forms.MenuItem
    Friend WithEvents pnlUpdateFrequency As System.Windows.Forms.Panel
    Friend WithEvents pnlTreeViewControls As System.Windows.Forms.Panel
    Friend WithEvents cmdDeleteList As System.Windows.Forms.Button
    Friend WithEvents cmdNewList As System.Windows.Forms.Button
    ''' <summary>
    ''' The tree view control that the current folder and list nodes above belong to.
    ''' </summary>
    Friend WithEvents ctlNSTreeview As ctlNSTreeview
    Friend WithEvents mnuAddFundamentalRangeRule As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAddTechFormulaRule As System.Windows.Forms.MenuItem
    Friend WithEvents cmdCloneList As System.Windows.Forms.Button
    Friend WithEvents mnuLibrary As System.Windows.Forms.ContextMenu
    Friend WithEvents Splitter1 As System.Windows.Forms.Splitter
    Friend WithEvents pnlStartingPopulation As System.Windows.Forms.Panel
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents lblCountHeader As System.Windows.Forms.Label
    Friend WithEvents lblSymbolListsHeader As System.Windows.Forms.Label
    Friend WithEvents mnuFolderMenu As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuFolder_NewFolder As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFolder_DeleteFolder As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFolder_RenameFolder As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem8 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuListMenu As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuSeparator2 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuEditCriteriaRule As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuList_ListMaintenance As System.Windows.Forms.MenuItem
    Friend WithEvents mnuList_BackupLists As System.Windows.Forms.MenuItem
    Friend WithEvents mnuList_RestoreLists As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFolder_ListMaintenance As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFolder_BackupLists As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFolder_RestoreLists As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem7 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuList_AddScanList As System.Windows.Forms.MenuItem
    Friend WithEvents mnuList_AddStaticList As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFolder_AddScanList As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFolder_AddStaticList As System.Windows.Forms.MenuItem
    Friend WithEvents mnuList_AddGroup As System.Windows.Forms.MenuItem
    Friend WithEvents mnuList_CloneList As System.Windows.Forms.MenuItem
    Friend WithEvents mnuList_RenameList As System.Windows.Forms.MenuItem
    Friend WithEvents mnuList_MoveList As System.Windows.Forms.MenuItem
    Friend WithEvents mnuList_MoveToNew As System.Windows.Forms.MenuItem
    Friend WithEvents mnuList_Import As System.Windows.Forms.MenuItem

    ''' <summary>
    ''' The ANSI PostMessageA entry point puts the message on the target window's queue and returns
    ''' at once without waiting for it to be processed. The result is nonzero on success and zero on
    ''' failure. The parameter named Int32 fills the lParam slot, and IntPtr for wParam and lParam
    ''' matches the pointer size of the process.
    ''' </summary>
    Private Declare Function PostMessage Lib "user32" Alias "PostMessageA" (ByVal hWnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As IntPtr, ByVal Int32 As IntPtr) As Integer

End Class
