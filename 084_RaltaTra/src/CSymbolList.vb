Option Explicit On
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports EldeLin
Imports EldeLin.modOTError
Imports EldeLin.modMain
Imports EldeLin.modLocalize
Imports EldeLin.modGeneral
Imports EldeLin.OSDataBaseCursorConcurrencyEnum
Imports EldeLin.ILanraFenList.enuListType
Imports OSUtility.modAppUtils
Imports OSUtility.modDBUtils
Imports OSUtility.modUtilityMain
Imports OSVBA
Imports OSVBA.CIDE
Imports OSVBA.modGlobals

''' <summary>
''' Implements basic symbol list functionality
''' </summary>
''' <remarks></remarks>
<ComClass("A9A5C0A0-9568-4967-9C7D-78D4D79FCEEC", "3F8B67F9-56E1-499F-A609-934284DE15C2", "2DA15293-A4F7-48A7-A92C-18C079F782AA")> _
Partial Public Class CSymbolList
    Implements EldeLin.ILanraFenList

#Region " Object Members "
    Public Sub New()
    End Sub

    Public Sub New(ByVal sListName As String)
        msListName = sListName
    End Sub

    Public Sub New(ByVal sListName As String, ByVal sFolderID As String)
        msListName = sListName
        msFolderID = sFolderID
    End Sub

    Private msListID As String = String.Empty
    Private msListName As String = String.Empty
    Private msParentListID As String = String.Empty
    Private msFolderID As String = String.Empty
    Private msFolderLookupID As String = String.Empty
    Private msDescription As String = String.Empty
    Private msProfile As String = String.Empty
    Private msScript As String = String.Empty
    Private msSQLText As String = String.Empty
    Private msSortCriteria As String = String.Empty
    Private msSortOrder As String = String.Empty
    Private msTemplate As String = String.Empty
    Private msVTGroupName As String = String.Empty
    Private mcBasedOn As Char
    Private mnListType As ILanraFenList.enuListType
    Private mnPeriodicity As enuPeriodicity
    Private mnCompression As Integer
    Private mnUpdateInterval As Integer
    Private mnTopSymbolsCount As Integer
    Private mnPassedCount As Integer
    Private mbIsAnalyzed As Boolean
    Private mbIsAlwaysAnalyzed As Boolean
    Private mbIsEditable As Boolean
    Private mbIsViewable As Boolean
    Private mbIsDeletable As Boolean
    Private mbIsQueryBased As Boolean
    Private mbDynamicScanList As Boolean
    Private mbUpdatePeriodically As Boolean
    Private mdLastCalculated As Date
    Private mdLastEdited As Date
    Private moSymbols As DataTable
    Private mcolCriteriaRules As CCriteriaRuleCollection
    Private mcolSubListColl As CSymbolListCollection
    Private moSortCriteria As CCriteriaRule      'sort criteria of the list
    Private maoStartListsInfo As New Generic.List(Of CStartListInfo)     'static list of lists information
    Private moStartLists As CSymbolListCollection    'static list of lists
    Private moStaticSymbols As New Generic.HashSet(Of String) 'static list of symbols
    Private moCysaTroSymbols As New Generic.Dictionary(Of String, TypeCysaTroSymbol)
#End Region

#Region " Shared Members "
    ''' <summary>
    ''' Shared by all instances.
    ''' </summary>
    Shared goLists As CSymbolListCollection      'list of lists
#End Region

#Region " Class Properties "
    Public Property VTGroupName() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return msVTGroupName
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As String)
            ' An invalid name shows a message and keeps the old value.
            If IsValidListName(Value) Then
                msVTGroupName = Value
            Else
                MsgBox("Invalid List Name", MsgBoxStyle.OkOnly, "Invalid List Name")
            End If
        End Set
    End Property

    'Lists -- STABALIZED
    ''' <summary>
    ''' Gets the container for child lists
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Lists() As CSymbolListCollection
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' Created on first access, so this property never returns Nothing after
                ' success.
                If mcolSubListColl Is Nothing Then mcolSubListColl = New CSymbolListCollection
                Return mcolSubListColl
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    'StartLists -- STABALIZED
    ''' <summary>
    ''' Gets the container for static start lists
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property StartLists() As CSymbolListCollection
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                If moStartLists Is Nothing Then moStartLists = New CSymbolListCollection
                Return moStartLists
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Gets the static list of starting lists
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>To be used internally in VBA</remarks>
    Friend ReadOnly Property StartListsInfo() As Generic.List(Of CStartListInfo)
        Get
            Return maoStartListsInfo
        End Get
    End Property

    'CriteriaRules -- AUGMENTED
    ''' <summary>
    ''' Gets the container for filter criteria rules
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property CriteriaRules() As CCriteriaRuleCollection
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' The setter accepts Nothing; the next read then creates an empty collection.
                If mcolCriteriaRules Is Nothing Then mcolCriteriaRules = New CCriteriaRuleCollection
                Return mcolCriteriaRules
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As CCriteriaRuleCollection)
            mcolCriteriaRules = Value
        End Set
    End Property

    'SortCriteria -- AUGMENTED
    ''' <summary>
    ''' Gets or sets the sort criteria used to sort the list
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>A technical or fundamental rule for sorting symbols</remarks>
    Public Property SortCriteria() As CCriteriaRule
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return moSortCriteria
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As CCriteriaRule)
            moSortCriteria = Value
        End Set
    End Property

    'HasSortCriteria -- AUGMENTED
    ''' <summary>
    ''' Checks if the list has a sort criteria rule
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>Can be moved to ILanraFenList</remarks>
    Public ReadOnly Property HasSortCriteria() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' Whitespace-only text counts as a sort rule here, although Compile skips it.
                Return Not (moSortCriteria Is Nothing) AndAlso moSortCriteria.RuleText <> ""
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    'SortOrder -- AUGMENTED
    ''' <summary>
    ''' Gets or sets the sort order (ascending/descending)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property SortOrder() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return msSortOrder
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As String)
            msSortOrder = Value
        End Set
    End Property

    'TopSymbolsCount -- AUGMENTED
    ''' <summary>
    ''' Gets or sets the number of top symbols to include in the output list
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property TopSymbolsCount() As Integer
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return mnTopSymbolsCount
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Integer)
            mnTopSymbolsCount = Value
        End Set
    End Property

    'DynamicScanList -- AUGMENTED
    ''' <summary>
    ''' Gets or sets the 'Topic list' attribute for each in the symbol lists
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>
    ''' Not ready to deprecate
    ''' @Preconditions: None
    ''' @Postconditions: None
    ''' </remarks>
    Public Property DynamicScanList() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return mbDynamicScanList
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbDynamicScanList = Value
        End Set
    End Property

    'LastCriteriaRule -- EXPIRED
    ''' <summary>
    ''' Gets the last criteria rule entered
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>
    ''' Deprecate/Refactor
    ''' Not ready to deprecate
    ''' @Preconditions: None
    ''' @Postconditions: None
    ''' </remarks>
    Public ReadOnly Property LastCriteriaRule() As CCriteriaRule
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                If CriteriaRules.Count > 0 Then
                    Return CriteriaRules.Item(CriteriaRules.Count - 1)
                Else
                    Return Nothing
                End If
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    'NumTechnicalCriteria 
    ''' <summary>
    ''' Gets the number of Technical criteria
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    Public ReadOnly Property NumTechnicalCriteria() As Integer
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Dim nNumTechnicalCriteria As Integer
                ' Reads the field, so asking for a count does not create an empty collection.
                If mcolCriteriaRules Is Nothing Then Return 0
                Dim crCriteria As CCriteriaRule
                For Each crCriteria In mcolCriteriaRules
                    If crCriteria.IsTechnicalRule Then
                        nNumTechnicalCriteria += 1
                    End If
                Next
                Return nNumTechnicalCriteria
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    'GetStaticSymbolsVB6 -- EXPIRED
    ''' <summary>
    ''' Gets a list of static symbols
    ''' </summary>
    ''' <param name="aoSymbols"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' Deprecate
    ''' Not ready to deprecate
    ''' only used within VBA 
    ''' @Preconditions: None
    ''' @Postconditions: None
    ''' </remarks>
    Public Function GetStaticSymbolsVB6(ByRef aoSymbols() As CNSSymbol) As Integer
        Dim sNativeInfo As String = String.Empty
        Dim nIndex As Integer
        Try
            ' With no static symbols the array is empty and 0 is returned. A HashSet has no
            ' defined order, so neither does the array.
            ReDim aoSymbols(moStaticSymbols.Count - 1)
            For Each sSymbol As String In moStaticSymbols
                ' The country comes from GlobalCountry and the exchange is left blank.
                aoSymbols(nIndex) = New CNSSymbol(sSymbol, GlobalCountry, "", enuSymbolType.enuSymbolTypeStock)
                nIndex += 1
            Next
            Return nIndex
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    'StaticSymbols -- EXPIRED
    ''' <summary>
    ''' Gets the static symbols list
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>
    ''' Deprecate
    ''' Not ready to deprecate
    ''' only used within VBA 
    ''' @Preconditions: None
    ''' @Postconditions: None
    ''' </remarks>
    Public ReadOnly Property StaticSymbols() As Generic.HashSet(Of String)
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return moStaticSymbols
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    'Symbols -- EXPIRED
    ''' <summary>
    '''Gets or sets static list of symbols for initialization
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>
    ''' Deprecate
    ''' Not ready to deprecate
    ''' only used within VBA 
    ''' @Preconditions: None
    ''' @Postconditions: None
    ''' </remarks>
    Public Property Symbols() As DataTable
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return moSymbols
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As DataTable)
            moSymbols = Value
        End Set
    End Property

    'CysaTroymbols - AUGMENTED
    ''' <summary>
    ''' Tracks symbols that have been chosen by CysaTro
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property CysaTroymbols As System.Collections.Generic.Dictionary(Of String, EldeLin.TypeCysaTroSymbol)
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return moCysaTroSymbols
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    'ListName -- STABALIZED
    ''' <summary>
    ''' Gets or sets the List Name/Caption
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ListName() As String Implements ILanraFenList.Name
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return msListName
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As String)
            ' An invalid name is ignored without any message.
            If IsValidListName(Value) Then
                If SetAttributeAtDatabase(Value) Then
                    msListName = Value
                End If
            End If
        End Set
    End Property

    'ListShortName 
    ''' <summary>
    ''' Gets the list short name
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>Shortname consists of 1) the word "list" and an underscore ("_") prefix and the List ID(ScanList Property) postfix</remarks>
    Public ReadOnly Property ListShortName() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' A leading minus becomes "U": "-12" gives "LIST_U12" and "7" gives "LIST_7".
                ' BuildListShortName builds the same names from integers, so the two must stay
                ' in step.
                If msListID.Substring(0, 1) = "-" Then
                    Return "LIST_U" & msListID.Substring(1)
                Else
                    Return "LIST_" & msListID
                End If
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    'ListFileName -- EXPIRED:
    ''' <summary>
    ''' Gets the List File Name
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>
    ''' No worries about deprecating; business logic code in UWCores
    ''' @Preconditions: Name is valid
    ''' @Postconditions: Valid List File Name is returned
    ''' </remarks>
    Public ReadOnly Property ListFileName() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return CSymbolList.ListFileName(msListName)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Tests if the list name can be used as a file name
    ''' </summary>
    ''' <param name="sListName">list name to test</param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>
    ''' No worries about deprecating; being used by UWComs code
    ''' @Preconditions: List name is provided
    ''' @Postconditions: Valid List File Name is returned
    ''' </remarks>
    Public Shared ReadOnly Property ListFileName(ByVal sListName As String) As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return CIDE.MakeValidVBAFileName(sListName)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    'ListNameWithProfile -- EXPIRED
    ''' <summary>
    ''' Gets the List Name/Caption with the profile
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>Can be recycled into the program</remarks>
    Public ReadOnly Property ListNameWithProfile() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                If msProfile = "" Then
                    Return msListName
                Else
                    Return msListName & " (" & msProfile & ")"
                End If
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    'ListID -- STABALIZED
    ''' <summary>
    ''' Gets or sets the List ID
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ListID() As String Implements ILanraFenList.Id
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return msListID
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As String)
            msListID = Value
        End Set
    End Property

    'DescriptiveID 
    ''' <summary>
    ''' List descriptive ID: [ListType][ScanList]
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    Public ReadOnly Property DescriptiveID() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Dim sListTypeName As String = ""
                Select Case ListType
                    Case ILanraFenList.enuListType.enuSystemList
                        sListTypeName = "SysList"
                    Case ILanraFenList.enuListType.enuCustomList
                        sListTypeName = "CustList"
                    Case ILanraFenList.enuListType.enuIndustryGroupList
                        sListTypeName = "IGList"
                    Case ILanraFenList.enuListType.enuCustomGroup
                        sListTypeName = "CustGroup"
                    Case ILanraFenList.enuListType.enuStaticSymbolList
                        sListTypeName = "StatList"
                End Select
                ' For example, a user list with ID "-5" gives "CustList-5". Types not listed
                ' return the ID alone.
                Return sListTypeName & msListID
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    'ParentListID -- STABALIZED
    ''' <summary>
    ''' Gets or sets the ID of the List's parent
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ParentListID() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return msParentListID
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As String)
            msParentListID = Value
        End Set
    End Property

    'FolderID -- STABALIZED
    ''' <summary>
    ''' Gets or sets the parent ListID for displaying in grouped view
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>CAN be MOVED to ILanraFenList</remarks>
    Public Property FolderID() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return msFolderID
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As String)
            msFolderID = Value
        End Set
    End Property

    'FolderLookupID -- STABALIZED
    ''' <summary>
    ''' Gets or sets the physical folder parent list ID when grouped view is off
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>CAN be MOVED to ILanraFenList</remarks>
    Public Property FolderLookupID() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return msFolderLookupID
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As String)
            msFolderLookupID = Value
        End Set
    End Property

    'Description -- STABALIZED
    ''' <summary>
    ''' Gets or sets the List's description
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Description() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return msDescription
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As String)
            msDescription = Value
        End Set
    End Property

    'Profile -- STABALIZED
    ''' <summary>
    ''' Gets or sets the profile for the values used
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Profile() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return msProfile
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As String)
            msProfile = Value
        End Set
    End Property

    'Script -- STABALIZED
    ''' <summary>
    ''' Gets or sets the List's script
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Script() As String Implements ILanraFenList.Script
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return msScript
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As String)
            msScript = Value
        End Set
    End Property

    'SortCriteriaText -- STABALIZED
    ''' <summary>
    ''' Gets or sets the text version of the sort criteria used for saving to omnidbs
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>Can be recycled into the program </remarks>
    Public Property SortCriteriaText() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return msSortCriteria
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As String)
            msSortCriteria = Value
        End Set
    End Property

    'SQLText -- STABALIZED
    ''' <summary>
    ''' Gets or sets SQL text which is composed of the Profile's criteria rules
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>
    ''' @Preconditions: Criteria exists
    ''' @Postconditions: SQL query of criteria will be returned
    ''' </remarks>
    Public Property SQLText() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' An empty filter is returned unchanged, so callers never get an empty "()"
                ' wrapper.
                If msSQLText.Length > 0 Then
                    If HasSortCriteria AndAlso IsQueryBased Then
                        ' For sorted query-based lists, only symbols with a stored sort value
                        ' for this list pass. msListID is inserted unquoted, so it must be
                        ' numeric.
                        Return "(" & msSQLText & ") " & _
                               "AND [Symbols].[Symbol] IN (" & _
                               "SELECT [Symbol] FROM [ScanSortValues] WHERE [ListId]=" & msListID & ")"
                    Else
                        Return msSQLText
                    End If
                Else
                    Return msSQLText
                End If
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As String)
            msSQLText = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets the sql text without the sort criteria portion
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    Friend ReadOnly Property SQLTextBasic() As String
        Get
            ' Unlike SQLText, never adds the ScanSortValues membership test.
            Return msSQLText
        End Get
    End Property

    'UpdatePeriodically -- STABALIZED
    ''' <summary>
    ''' Gets or sets the value that tells whether the list is automatically calculated on start-up and on a specific interval
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>Can be moved to ILanraFen; This will be depreciated</remarks>
    Public Property UpdatePeriodically() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return mbUpdatePeriodically
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbUpdatePeriodically = Value
        End Set
    End Property

    'UpdateInterval -- STABALIZED
    ''' <summary>
    ''' Gets or sets the value that determines the time interval after which the list is automatically re-calculated(seconds)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property UpdateInterval() As Integer
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return mnUpdateInterval
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Integer)
            mnUpdateInterval = Value
        End Set
    End Property

    'SQLTextActive -- STABALIZED
    ''' <summary>
    ''' Gets the SQL text of ACTIVE symbols that satisfy the criteria rules
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property SQLTextActive() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                If msSQLText.Length > 0 Then
                    If HasSortCriteria AndAlso IsQueryBased Then
                        ' A symbol counts as active when its status is 'A' or has no value.
                        Return "(" & msSQLText & ") AND ([Status]='A' OR [Status] IS NULL) " & _
                               "AND [Symbols].[Symbol] IN (" & _
                               "SELECT [Symbol] FROM [ScanSortValues] WHERE [ListId]=" & msListID & ")"
                    Else
                        Return "(" & msSQLText & ") AND ([Status]='A' OR [Status] IS NULL)"
                    End If
                Else
                    Return msSQLText
                End If
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    'IsEditable
    ''' <summary>
    ''' List is editable if set to 1, otherwise 0
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    Public Property IsEditable() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return mbIsEditable
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbIsEditable = Value
        End Set
    End Property

    'IsViewable
    ''' <summary>
    ''' List is viewable if set to 1, otherwise 0
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    Public Property IsViewable() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return mbIsViewable
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbIsViewable = Value
        End Set
    End Property

    'IsDeletable
    ''' <summary>
    ''' Gets or sets whether or not the list can be deleted
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property IsDeletable() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return mbIsDeletable
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbIsDeletable = Value
        End Set
    End Property

    'IsClonable
    ''' <summary>
    ''' Tells whether the list is clonable or not
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    Public ReadOnly Property IsClonable() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' Only lists that are not query based can be cloned.
                Return Not IsQueryBased
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    'IsAnalyzed -- STABALIZED
    ''' <summary>
    ''' Gets or sets whether the List is the active ONE
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property IsAnalyzed() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return mbIsAnalyzed
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            ' An always-analyzed list cannot be switched to not analyzed.
            If IsAlwaysAnalyzed Then
                mbIsAnalyzed = True
            Else
                mbIsAnalyzed = Value
            End If
        End Set
    End Property

    'IsAnyChildAnalyzed -- EXPIRED
    ''' <summary>
    ''' Gets whether any of the child lists is the active ONE
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>
    ''' Deprecate
    ''' Not ready to deprecate
    ''' only used within VBA 
    ''' @Preconditions: None
    ''' @Postconditions: Whether one of child lists is active will be returned
    ''' </remarks>
    Public ReadOnly Property IsAnyChildAnalyzed() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Dim oList As CSymbolList

                For Each oList In Lists
                    ' Or evaluates both sides, so the recursion also runs when the child
                    ' itself is analyzed.
                    If oList.IsAnalyzed Or oList.IsAnyChildAnalyzed Then Return True
                Next

                Return False
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    'IsAlwaysAnalyzed -- EXPIRED
    ''' <summary>
    ''' Gets or sets whether a List is always active
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>
    ''' Deprecate
    ''' Not ready to deprecate
    ''' only used within VBA 
    ''' @Preconditions: None
    ''' @Postconditions: None
    ''' </remarks>
    Public Property IsAlwaysAnalyzed() As Boolean Implements ILanraFenList.IsAlwaysAnalyzed
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return mbIsAlwaysAnalyzed
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbIsAlwaysAnalyzed = Value
            If mbIsAlwaysAnalyzed Then
                ' Turning this on also forces IsAnalyzed to True.
                IsAnalyzed = True
            End If
        End Set
    End Property

    'IsQueryBased -- STABALIZED
    ''' <summary>
    ''' Gets or sets whether the list is a query-based live list
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>Can be moved to julian.</remarks>
    Public Property IsQueryBased() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return mbIsQueryBased
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbIsQueryBased = Value
        End Set
    End Property

    'BasedOn 
    ''' <summary>
    ''' Gets or sets the property: "Fast Symbol List" is default for System lists and AllMktTrade for User lists 
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>being renamed from BasedOn import to BasedOn rename in the Julian list screen
    ''' This Property applies to any type of list. It is an inherited property dependent BasedOn symbol group
    ''' properties
    ''' </remarks>
    Public Property BasedOn() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return mcBasedOn
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As String)
            ' Only the first character is kept, so "MX" is stored as "M". An empty string has
            ' no first character, and this setter has no handler.
            mcBasedOn = Value.ToCharArray()(0)
        End Set
    End Property

    'IsUserList 
    ''' <summary>
    ''' Checks if the list is a User List
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    Public ReadOnly Property IsUserList() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' A negative ID marks a user list, and custom groups are excluded whatever
                ' their ID. A non-numeric ID makes Convert.ToInt32 throw.
                Return Not IsCustomGroup AndAlso Convert.ToInt32(ListID) < 0
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    'IsOmniScan 
    ''' <summary>
    ''' Checks if the list is an Omni Scan list
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    Public ReadOnly Property IsOmniScan() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return Not IsStatic AndAlso Not IsCustomGroup AndAlso Not IsPairTrader AndAlso Not IsOmniVest
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    'IsStatic 
    ''' <summary>
    ''' Checks if the List is a serving as Static List
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    Public ReadOnly Property IsStatic() As Boolean Implements ILanraFenList.IsStatic
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return ListType = ILanraFenList.enuListType.enuStaticSymbolList
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    'IsCustomGroup --STABALIZED
    ''' <summary>
    ''' Checks if the List is a serving as Static List
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    Public ReadOnly Property IsCustomGroup() As Boolean Implements ILanraFenList.IsCustomGroup
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return ListType = ILanraFenList.enuListType.enuCustomGroup
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    'IsPairTrader --STABILIZED
    ''' <summary>
    ''' Checks if the list is a pair trader list
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    Public ReadOnly Property IsPairTrader() As Boolean Implements ILanraFenList.IsPairTrader
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return ListType = ILanraFenList.enuListType.enuPairTrader
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    'IsOmniVest 
    ''' <summary>
    ''' Checks if the list is an OmniVest list
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    Public ReadOnly Property IsOmniVest() As Boolean Implements ILanraFenList.IsOmniVest
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return ListType = ILanraFenList.enuListType.enuOmniVest
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    'IsIndustryGroup -- EXPIRED:
    ''' <summary>
    ''' Checks if the list is an Industry Group List
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>
    ''' Deprecate/Refactor
    ''' safe to dump; only used inside uwcores VBA
    ''' @Preconditions: None
    ''' @Postconditions: None
    ''' </remarks>
    Public ReadOnly Property IsIndustryGroup() As Boolean Implements ILanraFenList.IsIndustryGroup
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Dim nID As Integer = 0
                ' IsNumeric also accepts decimals, and CInt rounds them, so "0.4" becomes 0
                ' and the result is False.
                If FolderLookupID.Length > 0 AndAlso IsNumeric(FolderLookupID) Then
                    nID = CInt(FolderLookupID)
                End If
                Return nID > 0
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    'IsPureTechnical -- EXPIRED:
    ''' <summary>
    ''' Checks if the list is Purely Technical
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>
    ''' Deprecate/Refactor
    ''' safe to dump; only used inside uwcores VBA
    ''' @Preconditions: at least one sort criteria rule exists
    ''' @Postconditions: list based on technical criteria will be returned
    ''' </remarks>
    Public ReadOnly Property IsPureTechnical() As Boolean Implements ILanraFenList.IsPureTechnical
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Dim oRule As CCriteriaRule

                'check if sort criteria is technical.
                If Not SortCriteria Is Nothing AndAlso Not SortCriteria.IsTechnicalRule Then Return False

                If CriteriaRules.Count = 0 Then Return False

                'check if all filter criteria is technical
                For Each oRule In CriteriaRules
                    If Not oRule.IsTechnicalRule Then Return False
                Next

                Return True
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    'Template -- EXPIRED:
    ''' <summary>
    ''' Gets or sets the template type
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>
    ''' Deprecate
    ''' Not ready to deprecate; awaiting inspection of code
    ''' Currently only used for user-defined/default lists naming schemes
    ''' @Preconditions: User is in View user mode AND user list name text box has focus
    ''' @Postconditions: The required naming scheme of the new list is returned
    ''' </remarks>
    Public Property Template() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return msTemplate
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As String)
            msTemplate = Value
        End Set
    End Property

    'ListType
    ''' <summary>
    ''' Gets or sets the List Type
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ListType() As ILanraFenList.enuListType Implements ILanraFenList.ListType
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return mnListType
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As ILanraFenList.enuListType)
            mnListType = Value
        End Set
    End Property

    'HasChildren -- EXPIRED
    ''' <summary>
    ''' Checks if the list has sub-lists
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>
    ''' Deprecate
    ''' Not ready to deprecate; awaiting inspection of code
    ''' only used within VBA 
    ''' @Preconditions: None
    ''' @Postconditions: None
    ''' </remarks>
    Public ReadOnly Property HasChildren() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return Lists.Count > 0
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    'HasMySymbolsStartLists --EXPIRED
    ''' <summary>
    ''' Checks if the list is based on Static lists other than My Schedule and My Symbols
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>
    ''' Deprecate
    ''' Not ready to deprecate; awaiting inspection of code
    ''' only used within VBA 
    ''' @Preconditions: None
    ''' @Postconditions: False will be returned if the list is based on "My Schedule" and "My Symbols" lists only or not based on Static lists at all 
    ''' </remarks>
    Public ReadOnly Property HasMySymbolsStartLists() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Dim oList As CSymbolList

                For Each oList In StartLists
                    ' True when any start list has a type other than user or system.
                    If oList.ListType <> enuCustomList AndAlso oList.ListType <> enuSystemList Then
                        Return True
                    End If
                Next

                Return False
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    'Count -- STABALIZED
    ''' <summary>
    ''' Gets or sets list matching symbols number
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks> may want to move to MG_SYMNUM formula at some point in the future </remarks>
    Public Property Count() As Integer
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return mnPassedCount
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Integer)
            mnPassedCount = Value
        End Set
    End Property

    'Priodicity -- STABALIZED
    ''' <summary>
    ''' Gets or sets the time periodicity of the bars upon which the List does its analysis and display on
    ''' LanraFen list screen
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Periodicity() As enuPeriodicity
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return mnPeriodicity
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As enuPeriodicity)
            mnPeriodicity = Value
        End Set
    End Property

    'Compression -- STABALIZED
    ''' <summary>
    ''' Gets or sets the time compression of the bars upon which the list does it's analysis and displays
    ''' on the LanraFen list screen
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Compression() As Integer
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return mnCompression
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Integer)
            mnCompression = Value
        End Set
    End Property

    'CountText -- STABALIZED
    ''' <summary>
    ''' Gets or sets the list symbol number(displayed representation)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>setting the passed counter property</remarks>
    Public Property CountText() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' For example, 1234567 shows as "1,234,567", using the current culture's
                ' separator.
                Return String.Format("{0:#,##0}", mnPassedCount)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As String)
            ' Non-numeric text is ignored and the count stays as it was.
            If IsNumeric(Value) Then mnPassedCount = Convert.ToInt32(Value)
        End Set
    End Property

    'LastEdited -- STABALIZED
    ''' <summary>
    ''' Gets or sets the time the list was last edited
    ''' </summary> 
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property LastEdited() As Date
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' When the stored date's day equals the date part of that parsed literal, it
                ' is replaced by Now and stored, so the first read changes the field.
                If mdLastEdited.Date = Convert.ToDateTime("#12:00:00#") Then mdLastEdited = Now
                Return mdLastEdited
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Date)
            mdLastEdited = Value
        End Set
    End Property

    'LastCalculated2 -- EXPIRED
    ''' <summary>
    ''' Gets the time the list was last calculated (it's VBA code executed)
    ''' </summary> 
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks> </remarks>
    Public ReadOnly Property LastCalculated2() As Date
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return mdLastCalculated
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    'LastCalculated --STABALIZED
    ''' <summary>
    ''' Gets or sets the time the list was last calculated (it's VBA code executed)
    ''' </summary> 
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    Public Property LastCalculated() As Date Implements ILanraFenList.LastCalculated
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' An unset value is replaced by Now and stored, so reading this getter changes
                ' the field. LastCalculated2 returns the raw value instead.
                If mdLastCalculated = Date.MinValue Then mdLastCalculated = Now
                Return mdLastCalculated
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Date)
            mdLastCalculated = Value
        End Set
    End Property

    'ContainsTechnicalFormulas -- EXPIRED
    ''' <summary>
    ''' Checks if the list's criteria or sort based on technical rule or formula
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>
    ''' Deprecate
    ''' Not ready to deprecate; awaiting inspection of code
    ''' only used within VBA 
    ''' @Preconditions: List exists
    ''' @Postconditions: the ID of the list will be returned
    ''' </remarks>
    Public ReadOnly Property ContainsTechnicalFormulas() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Dim oRule As CCriteriaRule
                For Each oRule In CriteriaRules
                    If oRule.CriteriaRuleType = enuCriteriaRuleType.enuTechnicalFormula OrElse IsQuoteBasedRule(oRule) Then Return True
                Next
                Return False
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

#End Region

#Region " Member Methods "

    Public Shared Function BuildListShortName(ByVal nId As Integer) As String
        Dim sNativeInfo As String = String.Empty
        Try
            ' Same naming rule as ListShortName; for example, -12 gives "LIST_U12".
            If nId < 0 Then
                Return "LIST_U" & Math.Abs(nId).ToString
            Else
                Return "LIST_" & nId.ToString
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    'IsValidListName 
    ''' <summary>
    ''' Checks if a valid list Name is used 
    ''' </summary>
    ''' <param name="sNewValue">Name of the List</param>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    Public Function IsValidListName(ByVal sNewValue As String) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Return sNewValue.Length > 0
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    'AddList -- STABILIZED
    ''' <summary>
    ''' Adds new list in the parent list collection 
    ''' </summary>
    ''' <param name="oSymbolList">List type object</param>
    ''' <returns>List type object</returns>
    ''' <remarks> may want to collapse into a passed collection count property in future if the symbols table is normalized </remarks>
    Public Function AddList(ByVal oSymbolList As CSymbolList) As CSymbolList
        Dim sNativeInfo As String = String.Empty
        Try
            Lists.AddList(oSymbolList)
            Return oSymbolList
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    'AddStartList0 
    ''' <summary>
    ''' Adds static list in the
    ''' </summary>
    ''' <param name="sListID">List ID</param>
    ''' <param name="sListName">List name</param>
    ''' <param name="sProfile">List profile</param>
    ''' <remarks>
    ''' Deprecate
    ''' </remarks>
    Public Sub AddStartList(ByVal sListID As String, ByVal sListName As String, ByVal sProfile As String)
        Dim sNativeInfo As String = String.Empty
        Try
            maoStartListsInfo.Add(New CStartListInfo(sListID, sListName, sProfile))
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    'AddStartList1 -- EXPIRED
    ''' <summary>
    ''' Adds a New Static List
    ''' </summary>
    ''' <param name="oSymbolList">Object of List type</param>
    ''' <returns>Creates a StartList object</returns>
    ''' <remarks>
    ''' Deprecate
    ''' Not ready to deprecate, this function only used within VBA 
    ''' May want to collapse into a passed collection count property in the future if the symbols table is normalized
    ''' @Preconditions: None
    ''' @Postconditions: A new static list will be created
    ''' </remarks>
    Public Function AddStartList(ByVal oSymbolList As CSymbolList) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            ' Returns False and leaves the collection unchanged when the list is already
            ' there. The StartLists call also creates moStartLists, so the field is set on the
            ' line below.
            If StartLists.Contains(oSymbolList) Then
                Return False
            Else
                moStartLists.AddList(oSymbolList)
                Return True
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    'DeleteStartList -- EXPIRED
    ''' <summary>
    ''' Deletes static list
    ''' </summary>
    ''' <param name="oSymbolList"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' Deprecate
    ''' Not ready to deprecate, this method only used within VBA. Watch out for enumerate is lists
    ''' @Preconditions: None
    ''' @Postconditions: Selected list will be deleted
    ''' </remarks>
    Public Function DeleteStartList(ByVal oSymbolList As CSymbolList) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            ' Returns True even when the list was not present.
            StartLists.Remove(oSymbolList)
            Return True
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    'AddStaticSymbol -- EXPIRED
    ''' <summary>
    ''' Adds a static symbol to the list
    ''' </summary>
    ''' <param name="sStaticSymbol">Symbol to be added</param>
    ''' <returns></returns>
    ''' <remarks>
    ''' Deprecate
    ''' Not ready to deprecate, this method only used within VBA, has to be rewritten for normalized symbol tables
    ''' @Preconditions: None
    ''' @Postconditions: the static symbol is added
    ''' </remarks>
    Public Function AddStaticSymbol(ByVal sStaticSymbol As String) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            ' Duplicates are rejected with False and the set is left unchanged.
            If moStaticSymbols.Contains(sStaticSymbol) Then
                Return False
            Else
                moStaticSymbols.Add(sStaticSymbol)
                Return True
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    'DeleteStaticSymbol -- EXPIRED
    ''' <summary>
    ''' Deletes a static symbol
    ''' </summary>
    ''' <param name="sStaticSymbol">Symbol to be deleted</param>
    ''' <returns></returns>
    ''' <remarks>
    ''' Deprecate
    ''' Not ready to deprecate, this method only used within VBA, has to be rewritten for normalized symbol tables
    ''' @Preconditions: None
    ''' @Postconditions: the static symbol is deleted
    ''' </remarks>
    Public Function DeleteStaticSymbol(ByVal sStaticSymbol As String) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            If Not moStaticSymbols.Contains(sStaticSymbol) Then
                Return False
            Else
                moStaticSymbols.Remove(sStaticSymbol)
                Return True
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    'GetNumOfSymbols -- EXPIRED:
    ''' <summary>
    ''' Gets list matching symbols number
    ''' </summary>
    ''' <param name="nNumSymbols">Matched symbol number</param>
    ''' <returns></returns>
    ''' <remarks>
    ''' Deprecate
    ''' Not ready to deprecate, this method only used within VBA 
    ''' @Preconditions: None
    ''' @Postconditions: the symbols number will be returned
    ''' </remarks>
    Public Function GetNumOfSymbols(ByRef nNumSymbols As Integer) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            ' Uses SQLText, so sorted query-based lists count only symbols with a stored sort
            ' value.
            goDBCD.GetNumSymbolSQL(enuSymbolType.enuSymbolTypeStock, SQLText, True, nNumSymbols)
            Return (nNumSymbols > 0)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    'GetSymbols1 
    ''' <summary>
    ''' Fills a list of matching symbols
    ''' </summary>
    ''' <param name="atSymbols">Array to be filled with symbol names|symbol countries and symbol types</param>
    ''' <param name="nNumSymbols">Matched symbol number</param>
    ''' <param name="bTopMembersOnly">If set True, gets the symbols satisfying the top filter only, otherwise get all symbols included in sort as well</param>
    ''' <returns>Boolean value telling whether some symbol is received or not</returns>
    ''' <remarks>
    ''' </remarks>
    Public Function GetSymbols(ByRef atSymbols() As tSymbol, ByRef nNumSymbols As Integer, _
        ByVal bTopMembersOnly As Boolean) As Boolean Implements ILanraFenList.GetSymbols
        Dim sNativeInfo As String = String.Empty
        Dim aoSymbols() As TypeSymbol
        Try
            GetSymbols(aoSymbols, nNumSymbols, bTopMembersOnly)

            ' With no symbols, this ReDim gives an empty array instead of failing. The copy
            ' relies on nNumSymbols from the call, not on the length of aoSymbols.
            ReDim atSymbols(nNumSymbols - 1)
            For nIndex As Integer = 0 To nNumSymbols - 1
                atSymbols(nIndex).sSymbol = aoSymbols(nIndex).sSymbol
                atSymbols(nIndex).sName = aoSymbols(nIndex).sName
                atSymbols(nIndex).sCountry = aoSymbols(nIndex).sCountry
                atSymbols(nIndex).sExchange = aoSymbols(nIndex).sExchange
                atSymbols(nIndex).nSymbolType = aoSymbols(nIndex).nType
                atSymbols(nIndex).sSector = aoSymbols(nIndex).sSector
                atSymbols(nIndex).sGroup = aoSymbols(nIndex).sGroup
                atSymbols(nIndex).sSubGroup = aoSymbols(nIndex).sSubGroup
            Next

            Return (nNumSymbols > 0)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    'GetSymbols2 -- STABALIZED
    ''' <summary>
    ''' Fills a list of matching symbols
    ''' </summary>
    ''' <param name="atSymbols">Array to be filled with symbol names|symbol countries and symbol types</param>
    ''' <param name="nNumSymbols">Matched symbol number</param>
    ''' <param name="bTopMembersOnly">If set True, gets the symbols satisfying the top filter only, otherwise get all symbols included in sort as well</param>
    ''' <returns>Boolean value telling whether some symbol is received or not</returns>
    ''' <remarks>
    ''' </remarks>
    Public Function GetSymbols(ByRef atSymbols() As TypeSymbol, _
         ByRef nNumSymbols As Integer, ByVal bTopMembersOnly As Boolean) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            ' Static lists are read through the list manager; all other lists query the
            ' symbols database.
            If IsStatic Then
                goSymbolListManager.GetStaticListSymbols(Me, bTopMembersOnly, atSymbols, nNumSymbols)
            Else
                ' bTopMembersOnly chooses SQLText, which for sorted query-based lists adds the
                ' ScanSortValues membership test. SQLTextBasic leaves that test out.
                goDBCD.GetSymbolListSQL(GlobalCountry, enuSymbolType.enuSymbolTypeStock, _
                    If(bTopMembersOnly, SQLText, SQLTextBasic), Not IsQueryBased, True, _
                    atSymbols, nNumSymbols)
            End If
            Return (nNumSymbols > 0)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    'GetSymbolsUsedInVb60 -- STABALIZED
    ''' <summary>
    ''' Used for getting symbols for futher processing in VBA 
    ''' Fills a list of matching symbols
    ''' </summary>
    ''' <param name="atTSymbols">Array to be filled with symbol names|symbol countries and symbol types</param>
    ''' <param name="nNumSymbols">Matched symbol number</param>
    ''' <returns>Boolean value telling whether some symbol is received or not</returns>
    ''' <remarks>
    ''' </remarks>
    'd4152 d4163
    Public Function GetSymbolsUsedInVb60(ByRef atTSymbols() As tSymbol, ByRef nNumSymbols As Integer) As Boolean
        Dim sNativeInfo As String = String.Empty
        Dim aoSymbols() As TypeSymbol
        Try
            Dim index As Integer
            Dim sSQL As String
            ' OrdinalIgnoreCase makes case variants of one symbol count as duplicates.
            Dim moSymbolsAdded As New Generic.HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

            ' Three cases choose the SQL. With no sort rule, rows are ordered by symbol. A
            ' fundamental sort orders by the Symbols column named in RuleText. Any other sort
            ' uses the values CalcSortCriteriaValues stored in ScanSortValues. Each case has
            ' variants for BasedOn "F" and for the sector columns chosen by ZacksGroupData.
            If SortCriteria Is Nothing OrElse SortCriteria.RuleText.Trim = "" Then
                ' Lists based on F read Symbols alone. The others LEFT JOIN ScanSymbols, which
                ' can return one row for each matching ScanSymbols row.
                If BasedOn = "F" Then
                    If goGlobals.ZacksGroupData Then
                        sSQL = String.Format("SELECT [Symbols].[Symbol] AS [Symbol], [Symbols].[Country] AS [Country], [Symbols].[Exchange] AS [Exchange], [Symbols].[Type] AS [Type], [Symbols].[Name] AS [Name], [Classification], [OmniDataClass], [ZGSector], [ZGGroup], [ZGSubGroup] FROM [Symbols] WHERE ({0}) ORDER BY [Symbols].[Symbol] ASC", SQLTextActive)
                    Else
                        sSQL = String.Format("SELECT [Symbols].[Symbol] AS [Symbol], [Symbols].[Country] AS [Country], [Symbols].[Exchange] AS [Exchange], [Symbols].[Type] AS [Type], [Symbols].[Name] AS [Name], [Classification], [OmniDataClass], [MGSECT], [MG_IG2], [MG_IG3] FROM [Symbols] WHERE ({0}) ORDER BY [Symbols].[Symbol] ASC", SQLTextActive)
                    End If
                Else
                    If goGlobals.ZacksGroupData Then
                        sSQL = String.Format("SELECT [Symbols].[Symbol] AS [Symbol], [Symbols].[Country] AS [Country], [Symbols].[Exchange] AS [Exchange], [Symbols].[Type] AS [Type], [Symbols].[Name] AS [Name], [Classification], [OmniDataClass], [ZGSector], [ZGGroup], [ZGSubGroup] FROM ([Symbols] LEFT JOIN [ScanSymbols] ON [Symbols].[Symbol] = [ScanSymbols].[Symbol]) WHERE ({0}) ORDER BY [Symbols].[Symbol] ASC", SQLTextActive)
                    Else
                        sSQL = String.Format("SELECT [Symbols].[Symbol] AS [Symbol], [Symbols].[Country] AS [Country], [Symbols].[Exchange] AS [Exchange], [Symbols].[Type] AS [Type], [Symbols].[Name] AS [Name], [Classification], [OmniDataClass], [MGSECT], [MG_IG2], [MG_IG3] FROM ([Symbols] LEFT JOIN [ScanSymbols] ON [Symbols].[Symbol] = [ScanSymbols].[Symbol]) WHERE ({0}) ORDER BY [Symbols].[Symbol] ASC", SQLTextActive)
                    End If
                End If
            ElseIf SortCriteria.CriteriaRuleType = enuCriteriaRuleType.enuFundamentalField Then
                If BasedOn = "F" Then
                    If goGlobals.ZacksGroupData Then
                        ' RuleText is used as a column name, so it must be a field of Symbols.
                        ' SortOrder goes in as text and must be ASC or DESC.
                        sSQL = String.Format("SELECT [Symbols].[Symbol] AS [Symbol], [Symbols].[Country] AS [Country], [Symbols].[Exchange] AS [Exchange], [Symbols].[Type] AS [Type], [Symbols].[Name] AS [Name], [Classification], [OmniDataClass], [ZGSector], [ZGGroup], [ZGSubGroup], [Symbols].[{0}] AS [Value]  FROM [Symbols] WHERE ({1}) ORDER BY [Symbols].[{0}] {2}, [Symbols].[Symbol] ASC", SortCriteria.RuleText, SQLTextActive, SortOrder)
                    Else
                        sSQL = String.Format("SELECT DISTINCT [Symbols].[Symbol] AS [Symbol], [Symbols].[Country] AS [Country], [Symbols].[Exchange] AS [Exchange], [Symbols].[Type] AS [Type], [Symbols].[Name] AS [Name], [Classification], [OmniDataClass], [MGSECT], [MG_IG2], [MG_IG3], [Symbols].[{0}] AS [Value]  FROM [Symbols] WHERE ({1}) ORDER BY [Value] {2}, [Symbols].[Symbol] ASC", SortCriteria.RuleText, SQLTextActive, SortOrder)
                    End If
                Else
                    If goGlobals.ZacksGroupData Then
                        sSQL = String.Format("SELECT [Symbols].[Symbol] AS [Symbol], [Symbols].[Country] AS [Country], [Symbols].[Exchange] AS [Exchange], [Symbols].[Type] AS [Type], [Symbols].[Name] AS [Name], [Classification], [OmniDataClass], [ZGSector], [ZGGroup], [ZGSubGroup], [Symbols].[{0}] AS [Value] FROM ([Symbols] LEFT JOIN [ScanSymbols] ON [Symbols].[Symbol] = [ScanSymbols].[Symbol]) WHERE ({1}) ORDER BY [Symbols].[{0}] {2}, [Symbols].[Symbol] ASC", SortCriteria.RuleText, SQLTextActive, SortOrder)
                    Else
                        sSQL = String.Format("SELECT [Symbols].[Symbol] AS [Symbol], [Symbols].[Country] AS [Country], [Symbols].[Exchange] AS [Exchange], [Symbols].[Type] AS [Type], [Symbols].[Name] AS [Name], [Classification], [OmniDataClass], [MGSECT], [MG_IG2], [MG_IG3], [Symbols].[{0}] AS [Value]  FROM ([Symbols] LEFT JOIN [ScanSymbols] ON [Symbols].[Symbol] = [ScanSymbols].[Symbol]) WHERE ({1}) ORDER BY [Value] {2}, [Symbols].[Symbol] ASC", SortCriteria.RuleText, SQLTextActive, SortOrder)
                    End If
                End If
            ElseIf BasedOn = "F" Then
                If goGlobals.ZacksGroupData Then
                    ' The WHERE test on [ListId] drops symbols with no sort value for this
                    ' list. Only symbols with a stored sort value are returned, ordered by
                    ' value and then symbol.
                    sSQL = String.Format("SELECT [Symbols].[Symbol] AS [Symbol], [Symbols].[Country] AS [Country], [Symbols].[Exchange] AS [Exchange], [Symbols].[Type] AS [Type], [Symbols].[Name] AS [Name], [Classification], [OmniDataClass], [ZGSector], [ZGGroup], [ZGSubGroup], [ScanSortValues].[Value] AS [Value] FROM ([Symbols] LEFT JOIN [ScanSortValues] ON [Symbols].[Symbol] = [ScanSortValues].[Symbol]) WHERE [ListId]={0} AND ({1}) ORDER BY [Value] {2}, [Symbols].[Symbol] ASC", ListID, SQLTextActive, SortOrder)
                Else
                    sSQL = String.Format("SELECT [Symbols].[Symbol] AS [Symbol], [Symbols].[Country] AS [Country], [Symbols].[Exchange] AS [Exchange], [Symbols].[Type] AS [Type], [Symbols].[Name] AS [Name], [Classification], [OmniDataClass], [MGSECT], [MG_IG2], [MG_IG3], [ScanSortValues].[Value] AS [Value] FROM ([Symbols] LEFT JOIN [ScanSortValues] ON [Symbols].[Symbol] = [ScanSortValues].[Symbol]) WHERE [ListId]={0} AND ({1}) ORDER BY [Value] {2}, [Symbols].[Symbol] ASC", ListID, SQLTextActive, SortOrder)
                End If
            Else
                If goGlobals.ZacksGroupData Then
                    sSQL = String.Format("SELECT [Symbols].[Symbol] AS [Symbol], [Symbols].[Country] AS [Country], [Symbols].[Exchange] AS [Exchange], [Symbols].[Type] AS [Type], [Symbols].[Name] AS [Name], [Classification], [OmniDataClass], [ZGSector], [ZGGroup], [ZGSubGroup], [ScanSortValues].[Value] AS [Value] FROM (([Symbols] LEFT JOIN [ScanSymbols] ON [Symbols].[Symbol] = [ScanSymbols].[Symbol]) LEFT JOIN [ScanSortValues] ON [Symbols].[Symbol] = [ScanSortValues].[Symbol]) WHERE [ListId]={0} AND ({1}) ORDER BY [Value] {2}, [Symbols].[Symbol] ASC", ListID, SQLTextActive, SortOrder)
                Else
                    sSQL = String.Format("SELECT [Symbols].[Symbol] AS [Symbol], [Symbols].[Country] AS [Country], [Symbols].[Exchange] AS [Exchange], [Symbols].[Type] AS [Type], [Symbols].[Name] AS [Name], [Classification], [OmniDataClass], [MGSECT], [MG_IG2], [MG_IG3], [ScanSortValues].[Value] AS [Value] FROM (([Symbols] LEFT JOIN [ScanSymbols] ON [Symbols].[Symbol] = [ScanSymbols].[Symbol]) LEFT JOIN [ScanSortValues] ON [Symbols].[Symbol] = [ScanSortValues].[Symbol]) WHERE [ListId]={0} AND ({1}) ORDER BY [Value] {2}, [Symbols].[Symbol] ASC", ListID, SQLTextActive, SortOrder)
                End If
            End If
            goDBCD.GetSymbolListFullSQL(GlobalCountry, enuSymbolType.enuSymbolTypeStock, sSQL, aoSymbols, 0)

            ' Sized for all rows. After duplicates are dropped, only the first nNumSymbols
            ' entries are filled.
            ReDim atTSymbols(aoSymbols.Length - 1) : nNumSymbols = 0
            For index = 0 To aoSymbols.Length - 1
                ' Joined queries can repeat a symbol. Only the first row is kept, and since
                ' rows arrive in sort order it is the best-ranked one.
                If Not moSymbolsAdded.Contains(aoSymbols(index).sSymbol) Then
                    moSymbolsAdded.Add(aoSymbols(index).sSymbol)
                    atTSymbols(nNumSymbols).nSymbolType = aoSymbols(index).nType
                    atTSymbols(nNumSymbols).sCountry = aoSymbols(index).sCountry
                    atTSymbols(nNumSymbols).sExchange = aoSymbols(index).sExchange
                    atTSymbols(nNumSymbols).sGroup = aoSymbols(index).sGroup
                    atTSymbols(nNumSymbols).sName = aoSymbols(index).sName
                    atTSymbols(nNumSymbols).sSector = aoSymbols(index).sSector
                    atTSymbols(nNumSymbols).sSubGroup = aoSymbols(index).sSubGroup
                    atTSymbols(nNumSymbols).sSymbol = aoSymbols(index).sSymbol
                    nNumSymbols += 1
                End If
            Next
            Return (nNumSymbols > 0)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    'GetSymbolsMinMaxGroup -- EXPIRED
    ''' <summary>
    ''' Returns only list matching symbols those subgroup number fall in between the range of min and max subgroup values
    ''' </summary>
    ''' <param name="atSymbols">Output symbol list</param>
    ''' <param name="nNumSymbols">Number of symbols filled into the list</param>
    ''' <param name="nMinGroup">The min number of symbols in a subgroup</param>
    ''' <param name="nMaxGroup">The max number of symbols in a subgroup</param>
    ''' <returns></returns>
    ''' <remarks>
    ''' Deprecate
    ''' Not ready to deprecate, this method only used within VBA 
    ''' @Preconditions: Min and Max subgroup values are provided
    ''' @Postconditions: the symbols with the subgroup bewteen min and max values will be returned
    ''' </remarks>
    Public Function GetSymbolsMinMaxGroup(ByRef atSymbols() As tSymbol, ByRef nNumSymbols As Integer, _
        ByVal nMinGroup As Integer, ByVal nMaxGroup As Integer) As Boolean
        Dim nFilteredCount As Integer
        Dim sNativeInfo As String = String.Empty
        Try
            If Not GetSymbolsUsedInVb60(atSymbols, nNumSymbols) Then Return False

            'return True if both the min and max are 0 (no group constraints)
            If nMinGroup = 0 AndAlso nMaxGroup = 0 Then Return True

            Dim oSymbols As tSymbol(), i, nGroupCount As Integer, oSymbolGroups As Dictionary(Of String, Integer)

            'assign counts to each sub_group
            oSymbolGroups = New Dictionary(Of String, Integer)(100)
            ' Leaves one spare slot. The filtered count can never exceed nNumSymbols.
            ReDim oSymbols(nNumSymbols)
            For i = 0 To nNumSymbols - 1
                'check for a group count in the group
                If oSymbolGroups.ContainsKey(atSymbols(i).sSubGroup) Then
                    nGroupCount = oSymbolGroups.Item(atSymbols(i).sSubGroup)
                    ' The entry is removed and added back below; that is how its count is
                    ' updated.
                    oSymbolGroups.Remove(atSymbols(i).sSubGroup)
                Else
                    nGroupCount = 0
                End If

                'now add the group back in with an increased count
                nGroupCount += 1
                ' A value of 0 or less means no cap. The first nMaxGroup symbols of each
                ' subgroup, in input order, are kept, but the count keeps rising past the cap.
                If nMaxGroup <= 0 Or nGroupCount <= nMaxGroup Then
                    oSymbols(nFilteredCount) = atSymbols(i)
                    nFilteredCount += 1
                End If

                'saved the updated count for the sub_group
                oSymbolGroups.Add(atSymbols(i).sSubGroup, nGroupCount)
            Next

            'return the count of the sub-group to remove any sub-groups that do not satisfy the min group criteria
            nNumSymbols = 0
            For i = 0 To nFilteredCount - 1
                ' The minimum test uses the subgroup's full count, not how many symbols were
                ' kept. A subgroup with 5 symbols, a max of 3 and a min of 4 keeps 3 symbols,
                ' because 5 >= 4.
                nGroupCount = oSymbolGroups(oSymbols(i).sSubGroup)
                ' A value of 0 or less means no minimum.
                If nMinGroup <= 0 Or nGroupCount >= nMinGroup Then
                    atSymbols(nNumSymbols) = oSymbols(i)
                    nNumSymbols += 1
                End If
            Next

            ' Filtering can leave nothing, so this can be False even when symbols were found.
            Return nNumSymbols > 0
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    'GetDBFieldsUsed -- AUGMENTED
    ''' <summary>
    ''' The function returns all active fields used including the List Short Name
    ''' </summary>
    ''' <param name="asFields">List of short field names</param>
    ''' <returns>Count of the short field names being used</returns>
    ''' <remarks>
    ''' Only used for updating the EOD database
    ''' Deprecate/Refactor
    ''' @Preconditions: 1)Both StartLists and StaticSymbols are used for static lists based on.
    ''' @Postconditions: All symbols included in user-defined list will exist in resulting list's SQL query
    ''' Not ready to deprecate
    ''' </remarks>
    Public Function GetDBFieldsUsed(ByRef asFields() As String) As Integer
        Dim sNativeInfo As String = String.Empty
        Dim sFieldName As String, crCriteria As CCriteriaRule, nIndex As Integer
        Try
            For nRuleIndex As Integer = 0 To CriteriaRules.Count - 1
                'only use non-list and non-technical fields
                crCriteria = CriteriaRules(nRuleIndex)
                ' List rules and technical formula rules add no field. Quote-based range rules
                ' are kept, because their type is not enuTechnicalFormula.
                If crCriteria.CriteriaRuleType = enuCriteriaRuleType.enuList OrElse crCriteria.CriteriaRuleType = enuCriteriaRuleType.enuTechnicalFormula Then Continue For

                'add the non-empty fields as an array
                sFieldName = crCriteria.FieldShortName
                If sFieldName.Length <> 0 Then
                    ' The array grows by one per field and is overwritten from index 0. When
                    ' nothing is added, an array passed in is left as it was, so the return
                    ' value, not the array length, is the count.
                    ReDim Preserve asFields(nIndex)
                    asFields(nIndex) = sFieldName
                    nIndex += 1
                End If
            Next

            'add the shortname for ALL lists mapped in the cross-list database
            If Not IsQueryBased Then
                ' Non-query lists also add their own short name, for example "LIST_U12".
                ReDim Preserve asFields(nIndex)
                asFields(nIndex) = ListShortName
                nIndex += 1
            End If

            Return nIndex
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    'Compile 
    ''' <summary>
    ''' Compiles the lists
    ''' </summary>
    ''' <param name="sErrors">The compile error string</param>
    ''' <returns></returns>
    ''' <remarks>
    ''' @Preconditions: For compiling the list, the sort criteria and the filter criteria have to be specified first. 
    ''' @Postconditions: If there is any compilation error, the errors will be populated into "sErrors" argument.
    ''' </remarks>
    Public Function Compile(ByRef sErrors As String) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            ' Passing -1 selects sort-rule grouping in ReformatErrors.
            Compile = Compile(sErrors, -1, False, False)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    'Compile 
    ''' <summary>
    ''' Compiles the lists
    ''' </summary>
    ''' <param name="sErrors">The compile error string</param>
    ''' <param name="nCurrentRuleIndex">Currently selected sort/criteria rule viz. the one that is opened in edit mode</param>
    ''' <param name="bCurrentRuleFailed">Indicates if the current selected criteria rule has compile error</param>
    ''' <param name="bSortRuleFailed">Indicates if the sort rule has compile error</param>
    ''' <returns></returns>
    ''' <remarks>
    ''' @Preconditions: For compiling the list, the sort criteria and the filter criteria have to be specified first. 
    ''' @Postconditions: If there is any compilation error, the errors will be populated into "sErrors" argument or the compilation failure of the rules is notified by passing the respective Boolean variable
    ''' </remarks>
    Public Function Compile(ByRef sErrors As String, ByVal nCurrentRuleIndex As Integer, _
        ByRef bCurrentRuleFailed As Boolean, ByRef bSortRuleFailed As Boolean) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Dim oRule As CCriteriaRule
            Dim nRuleIndex As Integer, sFormula As String, sReformattedErrors As String
            Dim bTechListCompiled As Boolean = False

            ' Cleared first because the parse and compile calls below write into it by
            ' reference.
            sErrors = ""
            'reset any old compiled list
            goTechnicalScans.DeleteList(Me)

            For nRuleIndex = 0 To CriteriaRules.Count - 1

                oRule = CriteriaRules(nRuleIndex)

                If oRule.CriteriaRuleType = enuCriteriaRuleType.enuTechnicalFormula OrElse IsQuoteBasedRule(oRule) Then
                    ' The formula lists are cleared at most once per compile, and only when at
                    ' least one technical or quote-based rule exists. The flag keeps a later
                    ' rule from clearing formulas already saved in this pass.
                    If Not bTechListCompiled Then
                        goTechnicalScans.DeleteAllTechnicalFormulaLists()
                        bTechListCompiled = True
                    End If

                    If oRule.CriteriaRuleType = enuCriteriaRuleType.enuTechnicalFormula Then
                        sFormula = oRule.RuleText
                    Else
                        sFormula = BuildQuoteRuleFormula(oRule)
                    End If

                    'create the new formula
                    goTechnicalScans.SaveFormulaToVBAPath(ListFileName, If(mbDynamicScanList, CTechnicalScans.enuScanFormulaType.enuBoolArray, CTechnicalScans.enuScanFormulaType.enuTechnicalFormula), ListFileName & "_" & (nRuleIndex + 1).ToString, sFormula)
                Else
                    goFundamentalScans.ParseScript(oRule, sErrors)
                End If

            Next nRuleIndex

            If Not moSortCriteria Is Nothing Then
                oRule = moSortCriteria

                'rebuild all tech formulas all the time currently
                If oRule.CriteriaRuleType = enuCriteriaRuleType.enuTechnicalFormula OrElse IsQuoteBasedRule(oRule) Then
                    ' Blank or whitespace-only sort formulas are skipped here, although
                    ' HasSortCriteria treats whitespace-only text as a sort rule.
                    If oRule.RuleText.Trim <> "" Then
                        ' The sort rule shares the same flag, so criteria rules and the sort
                        ' rule together clear the formula lists only once.
                        If Not bTechListCompiled Then
                            goTechnicalScans.DeleteAllTechnicalFormulaLists()
                            bTechListCompiled = True
                        End If
                        sFormula = oRule.RuleText
                        ' The sort formula is saved as a float array because
                        ' CalcSortCriteriaValues reads one numeric value per symbol from it.
                        goTechnicalScans.SaveFormulaToVBAPath(ListFileName, CTechnicalScans.enuScanFormulaType.enuFloatArray, ListFileName & "_Sort_1", sFormula)
                    End If
                Else
                    goFundamentalScans.ParseScript(oRule, sErrors)
                End If
            End If

            ' The VBA compile runs only when a formula was saved. Lists with only fundamental
            ' rules report parse errors alone.
            If bTechListCompiled Then goTechnicalScans.Compile(ListFileName, sErrors)

            'post-process and mark rule index as compiled
            If sErrors.Length > 0 Then
                sReformattedErrors = sErrors
                ' A negative index means the sort rule is the one being edited; the
                ' one-argument overload passes -1. Only sort errors are then grouped and only
                ' bSortRuleFailed is set. Otherwise bCurrentRuleFailed reports the criteria
                ' rule at that index.
                If nCurrentRuleIndex < 0 Then
                    bSortRuleFailed = ReformatErrors(sReformattedErrors, nCurrentRuleIndex)
                Else
                    bCurrentRuleFailed = ReformatErrors(sReformattedErrors, nCurrentRuleIndex)
                End If

                'the ole DLL reformat will return empty string, not nothing to specify success -- leave them alone in that case
                If sReformattedErrors <> String.Empty Then sErrors = sReformattedErrors
            End If

            ' Success means sErrors ended empty. Any error from parsing, compiling or
            ' reformatting makes this False.
            Return (sErrors Is Nothing OrElse sErrors.Length = 0)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    'UpdateSymbols -- ###
    ''' <summary>
    ''' Updates the list of symbols
    ''' </summary>
    ''' <param name="atSymbols">new list of symbols</param>
    ''' <remarks>
    ''' Deprecate/Refactor
    ''' To be deprecated when static lists retired
    ''' @Preconditions: None
    ''' @Postconditions: Symbols are added or deleted.  'My Symbols' list and any custom user lists (static lists) are able to do this.
    ''' </remarks>
    ''' <param name="atSymbols"></param>
    ''' <param name="nNumSymbols"></param>
    ''' <remarks></remarks>
    Public Sub UpdateSymbols(ByRef atSymbols() As tSymbol, ByVal nNumSymbols As Integer)
        Dim sNativeInfo As String = String.Empty
        Try
            Dim customGroupMgr As CCustomGroupManager, oSymbol As CNSSymbol, nIndex As Integer

            'do we want to throw an error here if the user tries to update static symbols for
            'a query based list
            If Not IsStatic Then Exit Sub

            'remove existing groups
            customGroupMgr = New CCustomGroupManager
            ' The file path is built from the list name, so after a rename it points at a
            ' different file.
            customGroupMgr.Initialize(UserAppPath & "\My Symbols\" & CFileDatabase.SymbolToFile(ListName))
            ' All groups are removed first, so this call replaces the list's whole content.
            customGroupMgr.RemoveAllGroups(False)

            Count = nNumSymbols
            If nNumSymbols = 0 Then
                ' With no symbols, only the count is refreshed and nothing is saved.
                customGroupMgr.UpdateSymbolsCount()
            Else
                'build the new static group
                For nIndex = 0 To nNumSymbols - 1
                    'add the appropriate custom group once if it does not exist
                    If Not customGroupMgr.GroupExists(atSymbols(nIndex).sSubGroup) Then customGroupMgr.AddGroup(atSymbols(nIndex).sSubGroup, atSymbols(nIndex).sSubGroup)

                    'add the symbol to the list
                    oSymbol = New CNSSymbol(atSymbols(nIndex).sSymbol, atSymbols(nIndex).sCountry, _
                        atSymbols(nIndex).sExchange, atSymbols(nIndex).nSymbolType)
                    ' Symbols are grouped by subgroup text; symbols with the same subgroup
                    ' share one group.
                    customGroupMgr.Groups(atSymbols(nIndex).sSubGroup).AddSymbol(oSymbol)
                Next nIndex
                customGroupMgr.Save()
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    'ReformatErrors -- EXPIRED
    ''' <summary>
    ''' Reformats the compilation errors
    ''' </summary>
    ''' <param name="sErrors">The compile error string</param>
    ''' <param name="nCurrentRuleIndex">Currently selected sort/criteria rule viz. the one that is opened in edit mode</param>
    ''' <returns></returns>
    ''' <remarks>
    ''' Deprecate
    ''' Not ready to deprecate; awaiting inspection of code
    ''' only used within VBA 
    ''' @Preconditions: Compilation error of current criteria/sort rule or overall sort/criteria rules exists 
    ''' @Postconditions: The sErrors will contain all the error details for the respectve phrases or they (sort/criteria rules) will be grouped under one head depending on nCurrentRuleIndex value and finally the Boolean will return if faulty current rule exists
    ''' </remarks>
    Private Function ReformatErrors(ByRef sErrors As String, ByVal nCurrentRuleIndex As Integer) As Boolean
        Dim asLines() As String, nIndex As Integer, sIdString As String, sErrorCurr As String = ""
        Dim sErrorOthers As String = "", nRuleIndex As Integer, bFirst As Boolean

        'don't bother cleaning the errors if not normalized purposes if they do not contain the list name
        If sErrors.IndexOf(ListFileName) < 1 Then
            sErrors = "" : Return False
        End If

        'break apart and clean the errors
        asLines = Split(sErrors, vbCrLf)
        sErrors = ""

        'group the errors for output
        If nCurrentRuleIndex >= 0 Then
            'if the rule is a criteria rule
            For nRuleIndex = 0 To CriteriaRules.Count - 1
                ' Each matching error line starts with this header, for example "FileName:
                ' Scan_2.TXT". Because ".TXT" is part of the prefix, rule 1 does not pick up
                ' lines for rule 10. When a line is kept, the header and the "; " after it
                ' become a tab. In criteria mode, sort-formula lines are never collected; in
                ' sort mode, criteria lines are never collected.
                sIdString = "FileName: " & ListFileName & "_" & CType(nRuleIndex + 1, String) & ".TXT"
                bFirst = True

                'start with each line symbol
                For nIndex = 0 To asLines.Length - 1

                    'ignore line if the symbol name does not match
                    If Not asLines(nIndex).StartsWith(sIdString) Then Continue For

                    'if the line is signifies the current filter index currently selected
                    If nCurrentRuleIndex = nRuleIndex Then
                        'add any header line
                        If bFirst Then
                            If sErrorCurr.Length > 0 Then sErrorCurr &= vbCrLf
                            sErrorCurr &= "The current Criteria Rule:" & vbCrLf
                            bFirst = False
                        End If

                        'add the line and strip the symbol id to reduce the clutter
                        sErrorCurr &= asLines(nIndex).Replace(sIdString & "; ", vbTab) & vbCrLf
                    Else
                        'add any header line
                        If bFirst Then
                            If sErrorOthers.Length > 0 Then sErrorOthers &= vbCrLf
                            ' Errors of the other rules are grouped under a header such as
                            ' "Criteria Rule #3:".
                            sErrorOthers &= String.Format("Criteria Rule #{0}:{1}", (nRuleIndex + 1).ToString, vbCrLf)
                            bFirst = False
                        End If

                        'add the line and strip the symbol id to reduce the clutter
                        sErrorOthers &= asLines(nIndex).Replace(sIdString & "; ", vbTab) & vbCrLf
                    End If
                Next nIndex
            Next
        Else
            'if the rule is a sort criteria rule then build the groupings
            sIdString = "FileName: " & ListFileName & "_Sort_1.TXT"
            bFirst = True

            'start with each line symbol
            For nIndex = 0 To asLines.Length - 1

                'if the line is signifies the current filter index currently selected
                If asLines(nIndex).StartsWith(sIdString) Then
                    If bFirst Then
                        If sErrorCurr.Length > 0 Then sErrorCurr &= vbCrLf
                        sErrorCurr &= "The sort criteria rule:" & vbCrLf
                        bFirst = False
                    End If

                    'add the line and strip the symbol id to reduce the clutter
                    sErrorCurr &= asLines(nIndex).Replace(sIdString & "; ", vbTab) & vbCrLf
                End If
            Next nIndex
        End If

        'summarize the errors
        If sErrorCurr.Length > 0 Or sErrorOthers.Length > 0 Then
            ' Errors of the current rule come first, followed by errors of the other rules.
            sErrors = "The following compile errors occured during calculation:" & vbCrLf & vbCrLf
            If sErrorCurr.Length > 0 Then
                sErrors &= sErrorCurr
            End If

            If sErrorOthers.Length > 0 Then
                sErrors &= sErrorOthers
            End If

            'add the globals if there are any
            If Not goIDE.GlobalCompiled() AndAlso goIDE.GlobalErrorString().Length > 0 Then
                ' Global compile errors are appended only when the global module failed and
                ' has error text.
                sErrors &= vbCrLf & vbCrLf & _
                    "The following are global compile errors that could be preventing the current List" & vbCrLf & _
                    "from successfully compiling:" & vbCrLf & vbCrLf & _
                    goIDE.GlobalErrorString()
            End If
        Else
            'output as nothing if there are no errors for this particular rule
            sErrors = ""
        End If
        'localize the string
        sErrors = TL(sErrors)
        ' True only when the current rule, or the sort rule in sort mode, had errors. Errors
        ' in other rules alone give False.
        Return sErrorCurr.Length > 0
    End Function

#End Region

#Region "IsAnalyzable"

    'IsAnalyzable -- STABILIZED with a possible problem
    ''' <summary>
    ''' Checks if the List is active/runnable
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>not allowing others than fundamental lists to have filter
    ''' 'was working based on F
    ''' This check may not be enough, some types of lists may not be
    ''' compatable with having priority (which is what turns on Is inAnalyzable
    ''' </remarks>
    Public ReadOnly Property IsAnalyzable() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' The comparison is case-sensitive, so "f" is not analyzable.
                Return mcBasedOn = "F" OrElse mcBasedOn = "D" OrElse mcBasedOn = "M"
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    'Evaluate -- m4209
    ''' <summary>
    '''Calculates a List and sets of lists
    ''' </summary>
    ''' <param name="bShowProgress">True for showing the progress bar otherwise False</param>
    ''' <returns></returns>
    ''' <remarks>ILanraFenListsMGR Code</remarks>
    Public Function Evaluate(ByVal bShowProgress As Boolean) As Boolean
        Dim oFilterSymbol As TypeSymbol
        Dim oSortSymbols() As TypeSymbol, nNumSortSymbols As Integer
        Dim sSQL As String
        Dim oProgress As frmBatchDownload
        Dim sNativeInfo As String = String.Empty
        Try
            Dim oTechFormula As CVBATechnicalFormula, oStartList As CSymbolList
            Dim oRule As CCriteriaRule, oSymbol As TypeSymbol
            Dim nRuleIndex As Integer, nSymbol As Integer, i As Integer
            Dim nStartTime As Long, nEvalStartTime As Long, nSaveStartTime As Long
            Dim bPassed As Boolean, nPassedCount As Integer, nCount As Integer
            Dim sRecordCountSQL As String
            Dim sStartListSQL As String = "", sAdditionalSQL As String = ""
            Dim nRecordCount As Integer
            Dim oConn As CClientDatabase
            Dim moSymbolsAdded As New Generic.HashSet(Of String)(StringComparer.CurrentCultureIgnoreCase)
            Dim sbSymbolSQL As New Text.StringBuilder, sSymbol As String

            ' Lists not based on F, D or M, such as those with U or G, return True without
            ' touching counts or tables.
            If Not IsAnalyzable Then Return True

            nStartTime = Now.Ticks

            'reset the current list
            mnPassedCount = 0

            oConn = goDBCD.GetSymbolsDatabase(GlobalCountry, enuSymbolType.enuSymbolTypeStock)
            goSymbolListManager.ResetList(Me)

            ' Query-based lists store no symbols here; only their matching count is computed.
            If IsQueryBased Then
                'Get the count of the records from the database for the list
                If SQLText <> "" Then
                    ' SQLTextActive adds the active-status test, so inactive symbols are not
                    ' counted.
                    sRecordCountSQL = "SELECT Count(Symbol) FROM [Symbols] WHERE " & SQLTextActive
                    mnPassedCount = oConn.ExecuteScalar(sRecordCountSQL)
                End If
            Else
                'Initialize all Criteria Rule passed counts to 0
                For Each oRule In CriteriaRules
                    oRule.SymbolCount = 0
                Next

                ' With no start lists the method returns early with a zero count. On this path
                ' the TotalCount row and the sort values are not updated.
                If StartLists.Count = 0 Then Return True

                '7)Need to Identify Record count
                'IF OUR CONDITION IS TECHNICALLY BASED THEN WE CAN ISOLATE OUT THE DATAPOINTS UNDER EACH CONDITION TO IDENTIFY EACH INDIVIDUAL LISTS RECORD COUNT
                If ContainsTechnicalFormulas Then
                    ' In this branch, symbols are held in memory and technical rules are
                    ' evaluated one symbol at a time. The other branch does all the work in
                    ' SQL.
                    nEvalStartTime = Now.Ticks

                    ' These numbers are initial capacities only. oPassed and oFailed are keyed
                    ' by symbol text.
                    Dim oPassed As New System.Collections.SortedList(5000), oFailed As New System.Collections.SortedList(5000)
                    Dim oCustomGroups As New System.Collections.SortedList(2000), oAddSympols As New System.Collections.SortedList(300)
                    Dim osStaticSymbols As New System.Collections.Specialized.StringCollection

                    'calculate the lists to use against the initial symbol list
                    For Each oStartList In StartLists
                        If oStartList.GetSymbols(oSortSymbols, nNumSortSymbols, True) Then
                            For nSymbol = 0 To nNumSortSymbols - 1
                                ' A symbol returned by several start lists is kept once, with
                                ' the data of the first start list that returned it.
                                If oPassed.Contains(oSortSymbols(nSymbol).sSymbol) Then Continue For

                                'add the symbol if it does not exist
                                oPassed.Add(oSortSymbols(nSymbol).sSymbol, oSortSymbols(nSymbol))

                                'make sure that the static symbol exists in the database
                                If oStartList.IsStatic Then goDBCD.GetSymbolsDatabase(GlobalCountry, enuSymbolType.enuSymbolTypeStock).CheckAddSymbol(oSortSymbols(nSymbol), False, 0)
                            Next nSymbol

                            ' Each start list that returned symbols adds its SQL followed by "
                            ' OR ".
                            sAdditionalSQL &= oStartList.SQLText & " OR "
                        End If
                    Next oStartList
                    ' Returning here also skips the sort step and the TotalCount update.
                    If oPassed.Count = 0 Then Return True

                    If bShowProgress Then
                        oProgress = New frmBatchDownload
                        oProgress.Initialize(TL("OmniScan Progress"), Nothing)
                        oProgress.StartPosition = FormStartPosition.Manual
                        CenterWindow(oProgress.Handle, gnAppWindow, False)

                        'only show the overall if there are no criteria rules present
                        oProgress.ProgressFileEnabled = CriteriaRules.Count > 1
                        oProgress.SetCancelVisible(False)
                        oProgress.Show()
                        oProgress.Refresh()
                    End If

                    'at this point, oPassed should contain all of the unique symbols that are included in any category displayed by passing the critiera of the selected start lists

                    'If it passes the start list.  Loop through the additional SQL and build it into a string
                    nRecordCount = oPassed.Count
                    ' Strips the trailing " OR " (4 characters). The string cannot be empty
                    ' here: oPassed is non-empty only if some start list returned symbols and
                    ' appended its SQL. For example, "A OR B OR " becomes "(A OR B)".
                    sAdditionalSQL = "(" & sAdditionalSQL.Remove(sAdditionalSQL.Length - 4, 4) & ")"

                    For nRuleIndex = 0 To CriteriaRules.Count - 1
                        oRule = CriteriaRules.Item(nRuleIndex)
                        If oRule.CriteriaRuleType = enuCriteriaRuleType.enuTechnicalFormula OrElse IsQuoteBasedRule(oRule) Then
                            oTechFormula = New CVBATechnicalFormula(ListFileName & "_" & (nRuleIndex + 1).ToString)

                            'show the current rule being processed
                            If bShowProgress Then oProgress.SetStatusMessage("Analyzing " & oRule.RuleDisplayText & "...")
                            ' SymbolCount was zeroed at the start of this branch, so each rule
                            ' starts counting from 0.
                            nPassedCount = oRule.SymbolCount
                            ' Both collections apply to one rule only: the failures to remove
                            ' and the cached results per filter symbol.
                            osStaticSymbols.Clear()
                            oAddSympols.Clear()

                            nCount = 0
                            For Each oSymbol In oPassed.Values
                                ' oProgress is Nothing when bShowProgress is False, so the
                                ' cancel check is skipped then.
                                If oProgress IsNot Nothing AndAlso oProgress.Cancelled Then
                                    If Not oTechFormula Is Nothing Then oTechFormula.Dispose()
                                    oProgress.Close()
                                    goProcess.ProcessMajor = TL("Done.")
                                    Return False
                                End If
                                ' Keeps the window responsive during the loop. Any pending UI
                                ' event can run at this point.
                                Application.DoEvents()

                                'resolve a symbol if the user has used it instead of ME or $BASE
                                If oRule.Symbol.Length Then
                                    oFilterSymbol = New TypeSymbol(oRule.Symbol, "", "", -1)
                                    If Not ResolveSpecialSymbol(oFilterSymbol, oSymbol, oFilterSymbol) Then
                                        'skip the full resolution if we found this symbol earlier
                                        If Not oAddSympols.Contains(oFilterSymbol.sSymbol) Then
                                            ' When resolution fails, the filter symbol is
                                            ' blanked and the list symbol itself is evaluated.
                                            If Not ResolveSymbol(oFilterSymbol, oSymbol, oFilterSymbol, True) Then oFilterSymbol.sSymbol = ""
                                        End If
                                    End If
                                Else
                                    ' oFilterSymbol is declared outside the loop, so it must
                                    ' be blanked here. Otherwise the previous symbol's filter
                                    ' would be reused.
                                    oFilterSymbol.sSymbol = ""
                                End If

                                ' Symbols already in oFailed are not evaluated again, but they
                                ' still count toward progress.
                                If Not oFailed.Contains(oSymbol.sSymbol) Then
                                    If oFilterSymbol.sSymbol.Length Then
                                        ' Many list symbols can resolve to the same filter
                                        ' symbol, for example the same subgroup. Its result is
                                        ' evaluated once per rule and then reused.
                                        If oAddSympols.Contains(oFilterSymbol.sSymbol) Then
                                            bPassed = DirectCast(oAddSympols(oFilterSymbol.sSymbol), Boolean)
                                        Else
                                            bPassed = goTechnicalScans.Evaluate(oFilterSymbol, oTechFormula)
                                            oAddSympols.Add(oFilterSymbol.sSymbol, bPassed)
                                        End If
                                    Else
                                        bPassed = goTechnicalScans.Evaluate(oSymbol, oTechFormula)
                                    End If

                                    If bPassed Then
                                        nPassedCount += 1
                                    Else
                                        ' Failures are only recorded here and removed after
                                        ' the loop, because oPassed cannot change while its
                                        ' Values are being enumerated.
                                        oFailed.Add(oSymbol.sSymbol, oSymbol)
                                        osStaticSymbols.Add(oSymbol.sSymbol)
                                    End If
                                End If

                                nCount += 1

                                If bShowProgress Then
                                    'if there is more than one rule then show the rules that have been completed
                                    If CriteriaRules.Count > 1 Then
                                        ' Percent of symbols done in this rule; for example,
                                        ' 250 of 1000 gives 25. The form is refreshed only
                                        ' when the whole-number percent changes.
                                        If CInt(nCount / oPassed.Count * 100) <> oProgress.ProgressFile Then
                                            oProgress.SetProgressFile(CInt(nCount / oPassed.Count * 100))
                                            oProgress.Refresh()
                                        End If

                                        ' Overall percent counts rules; for example, the
                                        ' second of four rules gives 50.
                                        If CInt((nRuleIndex + 1) / (CriteriaRules.Count) * 100) <> oProgress.ProgressOverall Then
                                            oProgress.SetProgressOverall(CInt((nRuleIndex + 1) / (CriteriaRules.Count) * 100))
                                            oProgress.Refresh()
                                        End If
                                    Else
                                        If CInt(nCount / oPassed.Count * 100) <> oProgress.ProgressOverall Then
                                            oProgress.SetProgressOverall(CInt(nCount / oPassed.Count * 100))
                                            oProgress.Refresh()
                                        End If
                                    End If
                                End If
                            Next oSymbol

                            ' After this removal, the next rule sees only symbols that passed
                            ' every earlier rule.
                            For i = 0 To osStaticSymbols.Count - 1
                                oPassed.Remove(osStaticSymbols(i))
                            Next

                            oRule.SymbolCount = nPassedCount
                            If Not oTechFormula Is Nothing Then oTechFormula.Dispose()
                        Else
                            ' List-type rules are skipped here and add nothing to the SQL.
                            If oRule.CriteriaRuleType <> enuCriteriaRuleType.enuList Then
                                ' Each fundamental rule is evaluated with the SQL of the start
                                ' lists and all earlier fundamental rules. Its own SQL is then
                                ' appended, so the next rule works on a narrower set.
                                goFundamentalScans.Evaluate2(sAdditionalSQL, nRecordCount, oRule, oPassed, oFailed)
                                sAdditionalSQL = sAdditionalSQL & " AND (" & oRule.SQLText & ")"
                            End If
                        End If
                    Next nRuleIndex

                    If bShowProgress Then
                        If Not oProgress Is Nothing Then
                            oProgress.Close() : oProgress = Nothing
                        End If
                    End If
                    TraceTiming(nEvalStartTime, String.Format("{0}: EVALUATE ONLY took ", msListName))

                    ' The final count is the number of symbols left after every rule removed
                    ' its failures.
                    mnPassedCount = oPassed.Count

                    'resave the items for the list
                    If mnPassedCount > 0 Then
                        nSaveStartTime = Now.Ticks

                        'save the current symbols
                        For Each oSymbol In oPassed.Values
                            ' One INSERT per passing symbol. Symbol and country pass through
                            ' SQLFixup, but ListID is inserted unquoted, so it must be numeric
                            ' text.
                            sSQL = String.Format("INSERT INTO [ScanSymbols] (ScanId,Symbol,Country,SymbolType) VALUES ({0},'{1}','{2}',{3})", ListID, SQLFixup(oSymbol.sSymbol), SQLFixup(oSymbol.sCountry), CType(oSymbol.nType, Integer))
                            oConn.Execute(sSQL)
                        Next

                        TraceTiming(nSaveStartTime, String.Format("{0}: SAVE ONLY took ", msListName))
                    End If
                Else

                    ' Used when no rule is technical: start lists and filter rules are
                    ' combined into a single SQL statement.
                    For Each oStartList In StartLists
                        'Faster calculations for Static Start list, Saves:
                        '(1) Opening of the Static Symbol List, 
                        '(2) loading the .DBF into the Symbol Details Collection, 
                        '(3) looping to add each symbol in the list to above
                        If oStartList.IsStatic Then
                            ' Static start lists only have their symbols added to the symbols
                            ' database here. This branch adds nothing to sStartListSQL for
                            ' them.
                            If oStartList.GetSymbols(oSortSymbols, nNumSortSymbols, False) Then
                                For nSymbol = 0 To nNumSortSymbols - 1
                                    goDBCD.GetSymbolsDatabase(GlobalCountry, enuSymbolType.enuSymbolTypeStock).CheckAddSymbol(oSortSymbols(nSymbol), False, 0)
                                Next
                            End If

                        ElseIf Not oStartList.IsQueryBased Then
                            ' Non-query start lists contribute their symbols as a literal IN
                            ' list. A symbol already added from an earlier start list is
                            ' skipped, case-insensitively.
                            If oStartList.GetSymbols(oSortSymbols, nNumSortSymbols, True) Then
                                For nSymbol = 0 To nNumSortSymbols - 1
                                    sSymbol = oSortSymbols(nSymbol).sSymbol
                                    If moSymbolsAdded.Contains(sSymbol) Then Continue For
                                    moSymbolsAdded.Add(sSymbol)
                                    sbSymbolSQL.Append("'")
                                    sbSymbolSQL.Append(SQLFixup(oSortSymbols(nSymbol).sSymbol))
                                    sbSymbolSQL.Append("',")
                                Next
                            End If
                        Else
                            ' Query-based start lists contribute their SQL directly.
                            sStartListSQL &= "(" & oStartList.SQLText & ") OR "
                        End If

                    Next

                    If sbSymbolSQL.Length Then
                        ' Drops the trailing comma; for example, "'A','B'," becomes "'A','B'".
                        sbSymbolSQL.Remove(sbSymbolSQL.Length - 1, 1)
                        sStartListSQL &= "(Symbol IN (" & sbSymbolSQL.ToString & ")) OR "
                    End If

                    'build the compiled SQL
                    If sStartListSQL <> String.Empty Then
                        ' Strips the last " OR " and then requires [Status] = 'A'. Unlike
                        ' SQLTextActive, a NULL status does not pass here.
                        sStartListSQL = "(" & sStartListSQL.Remove(sStartListSQL.Length - 4, 4) & ")"
                        sStartListSQL = "(" & sStartListSQL & " AND ([Status] = 'A'))"
                    End If

                    'get the count of the filters
                    If CriteriaRules.Count > 0 Then
                        For nRuleIndex = 0 To CriteriaRules.Count - 1
                            oRule = CriteriaRules.Item(nRuleIndex)
                            If oRule.CriteriaRuleType <> enuCriteriaRuleType.enuList Then
                                ' sAdditionalSQL grows by " AND (rule)" on each pass, so each
                                ' rule's count covers that rule and every earlier one. With
                                ' rules A then B, the counts are for A, then for A and B
                                ' together.
                                sAdditionalSQL = String.Format("{0} AND ({1})", sAdditionalSQL, oRule.SQLText)
                                sRecordCountSQL = "SELECT Count(*) FROM [Symbols] WHERE " & If(sStartListSQL <> String.Empty, "(" & sStartListSQL & ")" & sAdditionalSQL, sAdditionalSQL.Substring(5))
                                oRule.SymbolCount = oConn.ExecuteScalar(sRecordCountSQL)
                            End If
                        Next
                    End If

                    'grab the list of filtered symbol into the list table
                    If sStartListSQL <> String.Empty Then
                        ' The start-list and rule SQL are concatenated into the format string,
                        ' so a brace in them would be read as a format item. Only {0} is meant
                        ' to be substituted.
                        sSQL = String.Format("INSERT INTO [ScanSymbols] SELECT {0} AS [ScanId],Symbols.[Symbol],Symbols.[Country],Symbols.[Type] AS [SymbolType] FROM [Symbols] WHERE (" & sStartListSQL & ")" & sAdditionalSQL, msListID)
                    ElseIf sAdditionalSQL <> "" Then
                        sSQL = String.Format("INSERT INTO [ScanSymbols] SELECT {0} AS [ScanId],Symbols.[Symbol],Symbols.[Country],Symbols.[Type] AS [SymbolType] FROM [Symbols] WHERE " & sAdditionalSQL.Substring(5), msListID)
                    Else
                        sSQL = ""
                    End If

                    If sSQL <> String.Empty Then
                        ' Execute returns the number of rows inserted, which becomes the
                        ' passed count.
                        mnPassedCount = oConn.Execute(sSQL)
                    Else
                        mnPassedCount = 0
                    End If

                End If
            End If

            ' The sort step replaces the filter count with the number of symbols kept after
            ' the top-N trim.
            If HasSortCriteria Then
                CalcSortCriteriaValues()
                mnPassedCount = SetListSymbolsUsingSortOrder()
            End If

            'Update the total count in the cross-list database
            sSQL = "UPDATE [Lists] SET [TotalCount] =" & NumericToUS(mnPassedCount) & " WHERE [ListID] = " & ListID
            goSymbolListManager.DAOSystemLists.Execute(sSQL)

            TraceTiming(nStartTime, String.Format("{0}: ENTIRE EVALUATION took ", msListName))
            goProcess.ProcessMajor = TL("Done.")

            Return True
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    'SetListSymbolsUsingSortOrder -- EXPIRED
    ''' <summary>
    ''' Loads the Symbols in the list using Top Counts and Sort Order
    ''' </summary>
    ''' <remarks>
    ''' Deprecate
    ''' Not ready to deprecate, this method only used within VBA 
    ''' May want to collapse into a passed collection count property in the future
    ''' @Preconditions: None
    ''' @Postconditions: Deletes the ScanSortValues results that don't satisfy the top counts and sorting order criteria; also, deletes the matching results from ScanSymbols which are also excluded from Sorting process
    ''' </remarks>
    Private Function SetListSymbolsUsingSortOrder() As Integer
        ' CalcSortCriteriaValues, SQLText and GetSymbolsUsedInVb60 write this table name as
        ' their own literals, so keep them in step.
        Const sSYMBOL_VALUES_TABLE As String = "ScanSortValues"
        Const sSORT_FIELD_ID As String = "Value"

        Dim sSQL As String
        Dim oRS As dao.Recordset

        'select the top symbols and delete the rest of the sort values
        sSQL = String.Format("DELETE FROM [" & sSYMBOL_VALUES_TABLE & "] WHERE [ListId]={0} AND Symbol NOT IN (SELECT TOP {1} [Symbol] FROM [" & sSYMBOL_VALUES_TABLE & "] WHERE [ListId] = {2} ORDER BY [" & sSORT_FIELD_ID & "] {3}, [Symbol] ASC)", ListID, NumericToUS(mnTopSymbolsCount), ListID, SQLFixup(msSortOrder))
        ' dbFailOnError makes a failed delete raise an error. This method has no handler of
        ' its own, so the error goes to the caller's handler.
        goSymbolListManager.DAOSystemLists.Execute(sSQL, dao.RecordsetOptionEnum.dbFailOnError)

        '3)1st delete from scansymbols based on the stuff that was deleted from symbol_values
        sSQL = String.Format("DELETE FROM [ScanSymbols] WHERE [ScanId]={0} AND Symbol NOT IN (SELECT [Symbol] FROM [" & sSYMBOL_VALUES_TABLE & "] WHERE [ListId] = {0})", ListID)
        ' Must run after the trim above. Every ScanSymbols row without a surviving sort value
        ' is removed, including symbols for which the sort formula stored no value.
        goSymbolListManager.DAOSystemLists.Execute(sSQL, dao.RecordsetOptionEnum.dbFailOnError)

        sSQL = String.Format("SELECT [Symbol] FROM [" & sSYMBOL_VALUES_TABLE & "] WHERE [ListId]={0}", ListID)
        oRS = goSymbolListManager.DAOSystemLists.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenDynaset, dao.RecordsetOptionEnum.dbReadOnly)

        'm4203 -- FIX ORD- count was showing 0 wrongly
        Try
            With oRS
                If Not .EOF Then
                    ' A DAO dynaset reports RecordCount only for the rows visited so far.
                    ' MoveLast makes it the full count; without it, the count would cover only
                    ' the first row.
                    .MoveLast()
                    Return .RecordCount
                Else
                    Return 0
                End If
            End With
        Finally
            ' Runs on both return paths, so the recordset is always closed.
            oRS.Close()
        End Try
    End Function

    'CalcSortCriteriaValues -- EXPIRED
    ''' <summary>
    ''' Calculates the Sort Criteria Values for the Symbol List
    ''' </summary>
    ''' <remarks>
    ''' Deprecate
    ''' Not ready to deprecate, this method only used within VBA 
    ''' May want to collapse into a passed collection count property in the future
    ''' @Preconditions: None
    ''' @Postconditions: Data points are added to ScanSortValues for each matching symbol of sort id 
    ''' </remarks>
    Public Sub CalcSortCriteriaValues()
        Const sSYMBOL_VALUES_TABLE As String = "ScanSortValues"
        Dim sNativeInfo As String = String.Empty
        Dim oFuncSort As CVBAFuncFloat, nNumSymbols As Integer, oSymbols() As TypeSymbol
        Dim nValueOut As Single
        Try
            Dim sSQL As String
            Dim nRow As Integer

            ' Without a sort rule, any values already stored for this list are left as they
            ' are.
            If moSortCriteria Is Nothing Then Exit Sub

            'Delete the existing set of values from SymbolValues table:
            sSQL = "DELETE * FROM [" & sSYMBOL_VALUES_TABLE & "] WHERE [ListId]=" & ListID
            ' Cleared before refilling, so a rerun does not add a second value for the same
            ' symbol.
            goSymbolListManager.DAOSystemLists.Execute(sSQL)

            ' This name must match the "_Sort_1" formula that Compile saves for the sort rule.
            ' If either side is renamed, this refers to a different formula name.
            oFuncSort = New CVBAFuncFloat(ListFileName & "_Sort_1")

            'use alowtechgroups for dynamic lists only (redundant)
            If Not GetSymbols(oSymbols, nNumSymbols, False) Then Exit Sub

            'Refine by sort criteria and Load the coll with new Matching Symbols
            For nRow = 0 To nNumSymbols - 1

                ' Only symbols for which the formula evaluates successfully get a row. The
                ' others have no value and are later removed by SetListSymbolsUsingSortOrder.
                If goTechnicalScans.Evaluate(oSymbols(nRow), oFuncSort, nValueOut) Then

                    'only add the symbol if it passed the sort formula
                    sSQL = String.Format("INSERT INTO [" & sSYMBOL_VALUES_TABLE & "] ([ListId], [Symbol], [Value]) VALUES ({0},'{1}',{2})", ListID, SQLFixup(oSymbols(nRow).sSymbol), NumericToUS(nValueOut))
                    goSymbolListManager.DAOSystemLists.Execute(sSQL)
                End If
            Next nRow
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally
            If Not oFuncSort Is Nothing Then oFuncSort.Dispose()
        End Try
    End Sub

    'SaveCount -- EXPIRED
    ''' <summary>
    ''' Saves the matching symbols(display format) count to the cross-list database
    ''' </summary>
    ''' <remarks>
    ''' Deprecate/Refactor
    ''' Not ready to deprecate, this method only used within VBA 
    ''' May want to collapse into a passed collection count property in the future
    ''' </remarks>
    Public Sub SaveCount(ByVal nCount As Integer)
        Dim sNativeInfo As String = String.Empty
        Try
            Dim sSQL As String

            ' The TotalCount row is updated along with the in-memory count.
            mnPassedCount = nCount

            'resave the item for the list
            sSQL = "UPDATE [Lists] SET [TotalCount] =" & NumericToUS(mnPassedCount) & " WHERE [ListID] = " & ListID
            goSymbolListManager.DAOSystemLists.Execute(sSQL)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    'CopyTo -- AUGMENTED
    ''' <summary>
    ''' Copies the List properties and object to the collection
    ''' </summary>
    ''' <param name="oList">Parent collection object</param>
    ''' <remarks>
    ''' Deprecate
    ''' Not ready to deprecate; awaiting inspection of code
    ''' only used within VBA 
    ''' @Preconditions: The List must be fully formed
    ''' @Postconditions: A duplicate/clone list will be created
    ''' </remarks>
    Public Sub CopyTo(ByVal oList As CSymbolList, ByVal bAnalyzedOnly As Boolean)
        Dim sNativeInfo As String = String.Empty
        Try

            'copy all of this objects properties to the passed object
            oList.ListName = msListName
            oList.ListID = msListID
            oList.FolderID = msFolderID
            oList.FolderLookupID = msFolderLookupID
            oList.ParentListID = msParentListID
            oList.Description = msDescription
            oList.Script = msScript
            oList.SortCriteria = moSortCriteria

            oList.UpdateInterval = mnUpdateInterval
            oList.UpdatePeriodically = mbUpdatePeriodically
            oList.SQLText = msSQLText
            oList.IsDeletable = mbIsDeletable
            oList.IsEditable = mbIsEditable
            oList.IsViewable = mbIsViewable
            ' IsAnalyzed is set before IsAlwaysAnalyzed. If the source is always analyzed, the
            ' second setter forces IsAnalyzed to True anyway.
            oList.IsAnalyzed = mbIsAnalyzed
            oList.IsAlwaysAnalyzed = mbIsAlwaysAnalyzed
            oList.IsQueryBased = mbIsQueryBased
            oList.BasedOn = mcBasedOn
            oList.Periodicity = mnPeriodicity
            oList.Compression = mnCompression
            oList.ListType = mnListType
            oList.LastEdited = mdLastEdited
            oList.LastCalculated = mdLastCalculated
            oList.mnPassedCount = mnPassedCount
            oList.Template = msTemplate
            oList.Symbols = moSymbols
            oList.SortOrder = msSortOrder
            oList.TopSymbolsCount = mnTopSymbolsCount

            'copy all the start lists
            For Each oStartList As CSymbolList In StartLists
                ' The start lists are added to the target, not cloned.
                oList.StartLists.AddList(oStartList)
            Next

            'copy the sort criteria
            oList.SortCriteria = SortCriteria

            'copy the criteria rules
            For Each oRule As CCriteriaRule In CriteriaRules
                oList.CriteriaRules.Add(oRule)
            Next

            'build the array of child lists
            Dim oSubList As CSymbolList, oNewSubList As CSymbolList
            For Each oSubList In Lists
                'only clone if all sublists or analyzed sublists
                If Not bAnalyzedOnly OrElse oSubList.IsAnalyzed OrElse oSubList.IsAnyChildAnalyzed Then
                    ' Each kept sub-list is cloned recursively with the same filter.
                    oNewSubList = New CSymbolList(oSubList.ListName) : oSubList.CopyTo(oNewSubList, bAnalyzedOnly)
                    oList.AddList(oNewSubList)
                End If
            Next

            'copy all of the static symbols that the user has added
            'additional symbols will not be removed though.
            If moStaticSymbols.Count > 0 Then
                For Each sSymbol As String In moStaticSymbols
                    oList.AddStaticSymbol(sSymbol)
                Next
            End If

            'copy the CysaTro symbols:
            If moCysaTroSymbols.Count > 0 Then
                For Each oItem As KeyValuePair(Of String, TypeCysaTroSymbol) In moCysaTroSymbols
                    ' Dictionary.Add throws if the target already holds one of these keys.
                    oList.CysaTroymbols.Add(oItem.Key, oItem.Value)
                Next
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    'GetLists 
    ''' <summary>
    ''' Sets the 
    ''' </summary>
    ''' <param name="colLists"></param>
    ''' <param name="bAnalyzedOnly"></param>
    ''' <param name="sBasedOn"></param>
    ''' <remarks>
    ''' Deprecate
    ''' Not ready to deprecate; awaiting inspection of code
    ''' only used within VBA 
    ''' @Preconditions: None
    ''' @Postconditions: Get passed list
    ''' </remarks>
    Public Sub GetLists(ByVal colLists As CSymbolListCollection, ByVal bAnalyzedOnly As Boolean, ByVal sBasedOn As String)
        Dim sNativeInfo As String = String.Empty
        Try
            Dim oList As CSymbolList

            'if this list is OK to add to the list then add it
            For Each oList In Lists
                ' A list filtered out here is still searched below, so its children can still
                ' be added. The order is depth-first, with each parent before its children.
                If Not bAnalyzedOnly OrElse oList.IsAnalyzed Then
                    ' BasedOn is matched case-insensitively, and an empty sBasedOn matches
                    ' every list.
                    If sBasedOn = "" OrElse String.Compare(oList.BasedOn, sBasedOn, True) = 0 Then
                        colLists.AddList(oList)
                    End If
                End If

                'recursively get the rest of the lists
                oList.GetLists(colLists, bAnalyzedOnly, sBasedOn)
            Next oList
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    'FindListByID -- EXPIRED
    ''' <summary>
    ''' Locates a list by its ID
    ''' </summary>
    ''' <param name="sListID"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' Deprecate
    ''' Not ready to deprecate; awaiting inspection of code
    ''' only used within VBA 
    ''' @Preconditions: None
    ''' @Postconditions: List with passed ID will be returned
    ''' </remarks>
    Public Function FindListByID(ByVal sListID As String) As CSymbolList
        Dim sNativeInfo As String = String.Empty
        Try
            Dim oList As CSymbolList, oNewList As CSymbolList

            For Each oList In Lists
                If oList.ListID = sListID Then Return oList
                ' Depth-first: a list's own ID is checked before its children, and its
                ' children before later siblings.
                oNewList = oList.FindListByID(sListID) : If Not oNewList Is Nothing Then Return oNewList
            Next

            Return Nothing
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    'FindListByIDForImport -- EXPIRED:
    ''' <summary>
    ''' Locates a list by its ID
    ''' </summary>
    ''' <param name="sListID"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' Deprecate
    ''' Not ready to deprecate; 'JulianImportList
    ''' @Preconditions: None
    ''' @Postconditions: List with passed ID and Name will be returned
    ''' </remarks>
    Public Function FindListByIDForImport(ByVal sListID As String, ByVal sListName As String) As CSymbolList
        Dim sNativeInfo As String = String.Empty
        Try
            Dim oList As CSymbolList, oNewList As CSymbolList

            For Each oList In Lists
                If oList.ListID = sListID AndAlso oList.ListName = sListName Then Return oList
                ' Only the top level also requires the name to match; deeper levels match on
                ' ID alone.
                oNewList = oList.FindListByID(sListID) : If Not oNewList Is Nothing Then Return oNewList
            Next

            Return Nothing
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    'FindListByName -- EXPIRED
    ''' <summary>
    ''' Locates a list by its name
    ''' </summary>
    ''' <param name="sListName"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' Deprecate
    ''' Not ready to deprecate; awaiting inspection of code
    ''' only used within VBA 
    ''' @Preconditions: None
    ''' @Postconditions: List with passed Name will be returned
    ''' </remarks>
    Public Function FindListByName(ByVal sListName As String) As CSymbolList
        Dim sNativeInfo As String = String.Empty
        Try
            Dim oList As CSymbolList, oNewList As CSymbolList

            For Each oList In Lists
                ' The name comparison is case-insensitive.
                If String.Compare(oList.ListName, sListName, True) = 0 Then Return oList
                oNewList = oList.FindListByName(sListName) : If Not oNewList Is Nothing Then Return oNewList
            Next

            Return Nothing
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

#End Region

#Region "Update Default Properties Methods"

    'SetDefaultProperties 
    ''' <summary>
    ''' This time, the constant list types will be set for the pre-defined LanraFen Lists only
    ''' </summary>
    ''' <param name="nListType"></param>
    ''' <remarks></remarks>
    Public Sub SetDefaultProperties(ByVal nListType As ILanraFenList.enuListType)
        Dim sNativeInfo As String = String.Empty
        Try
            Select Case nListType
                Case ILanraFenList.enuListType.enuPairTrader
                    ' Pair trader lists get the custom-list defaults, which set enuUser, so
                    ' their own type is set again afterwards. Types not listed here leave the
                    ' properties unchanged.
                    SetDefaultCustomListProperties()
                    ListType = ILanraFenList.enuListType.enuPairTrader
                    'LanraFen System Lists:
                    'for Intraday/IGV data
                Case ILanraFenList.enuListType.enuCustomList
                    SetDefaultCustomListProperties()
                Case ILanraFenList.enuListType.enuIndustryGroupList
                    SetDefaultSystemListProperties()
                Case ILanraFenList.enuListType.enuSystemList
                    SetDefaultSystemListProperties()
                Case ILanraFenList.enuListType.enuStaticSymbolList
                    SetDefaultStaticListProperties()
                Case ILanraFenList.enuListType.enuCustomGroup
                    SetDefaultGroupListProperties()
            End Select
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    'ContainsAnyField
    ''' <summary>
    ''' Checks if the active SQL text of the list uses any of the given fields
    ''' </summary>
    ''' <param name="colFields">fields to look for</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ContainsAnyField(ByVal colFields As System.Collections.Specialized.StringCollection) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Dim sField As String
            For Each sField In colFields
                ' A plain substring test that ignores case, so "VOL" matches "VOLUME", and
                ' every non-empty active text contains "Status".
                If InStr(SQLTextActive, sField, CompareMethod.Text) > 0 Then Return True
            Next
            Return False
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    'ContainsTimeframe
    ''' <summary>
    ''' Checks if the criteria rules of the list use the given timeframe(s)
    ''' </summary>
    ''' <param name="nTimeframeFilter">kind of timeframe to look for</param>
    ''' <param name="oTimeframe">timeframe to look for when a specific one is requested</param>
    ''' <param name="bOnlyThisTimeframe">True if all rules must use the requested timeframe</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ContainsTimeframe(ByVal nTimeframeFilter As enuTimeframeFilter, ByVal oTimeframe As OSUtility.CPeriod, ByVal bOnlyThisTimeframe As Boolean) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Dim oRule As CCriteriaRule
            Dim nRuleIndex As Integer
            Dim bContains As Boolean = False

            ' enuAll returns True even when there are no rules.
            If nTimeframeFilter = enuTimeframeFilter.enuAll Then Return True

            For nRuleIndex = 0 To CriteriaRules.Count - 1
                oRule = CriteriaRules(nRuleIndex)
                Select Case nTimeframeFilter
                    Case enuTimeframeFilter.enuSpecific
                        If oRule.Timeframe.CompareTo(oTimeframe) = 0 Then
                            bContains = True
                        ElseIf bOnlyThisTimeframe Then
                            ' With bOnlyThisTimeframe, a single rule that does not match makes
                            ' the result False.
                            Return False
                        End If
                    Case enuTimeframeFilter.enuAllEndOfDay
                        If oRule.Timeframe.Periodicity <> enuPeriodicity.enuPeriodMinutes AndAlso oRule.Timeframe.Periodicity <> enuPeriodicity.enuPeriodTicks Then
                            bContains = True
                        ElseIf bOnlyThisTimeframe Then
                            Return False
                        End If
                    Case enuTimeframeFilter.enuAllIntraday
                        If oRule.Timeframe.Periodicity = enuPeriodicity.enuPeriodMinutes OrElse oRule.Timeframe.Periodicity = enuPeriodicity.enuPeriodTicks Then
                            bContains = True
                        ElseIf bOnlyThisTimeframe Then
                            Return False
                        End If
                End Select
            Next

            ' With no rules, every filter other than enuAll gives False.
            Return bContains
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    'HasPrePostMarketCriterias
    ''' <summary>
    ''' Checks if any criteria rule is based on the pre or post market session
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function HasPrePostMarketCriterias() As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Dim oRule As CCriteriaRule
            Dim nRuleIndex As Integer
            For nRuleIndex = 0 To CriteriaRules.Count - 1
                oRule = CriteriaRules(nRuleIndex)
                If oRule.TradingSession = enuTradingSession.enuPreMarket OrElse oRule.TradingSession = enuTradingSession.enuPostMarket Then Return True
            Next
            Return False
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    'HasOnlyPrePostMarketCriterias
    ''' <summary>
    ''' Checks if all criteria rules are based on the pre or post market session
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function HasOnlyPrePostMarketCriterias() As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Dim oRule As CCriteriaRule
            Dim nRuleIndex As Integer
            For nRuleIndex = 0 To CriteriaRules.Count - 1
                oRule = CriteriaRules(nRuleIndex)
                If oRule.TradingSession <> enuTradingSession.enuPreMarket AndAlso oRule.TradingSession <> enuTradingSession.enuPostMarket Then Return False
            Next
            ' With no rules, this returns True.
            Return True
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    'GetMinimumTimeframe
    ''' <summary>
    ''' Gets the smallest time based timeframe used by the criteria rules
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetMinimumTimeframe() As OSUtility.CPeriod
        Dim sNativeInfo As String = String.Empty
        Try
            Dim oRule As CCriteriaRule
            Dim nRuleIndex As Integer
            Dim oMinTimeframe As New OSUtility.CPeriod

            For nRuleIndex = 0 To CriteriaRules.Count - 1
                oRule = CriteriaRules(nRuleIndex)
                If oRule.Timeframe.TimeBased Then
                    ' enuNone means no timeframe has been picked yet. If no rule is time
                    ' based, the period is returned in its initial state.
                    If oMinTimeframe.Periodicity = enuPeriodicity.enuPeriodInvalid OrElse oRule.Timeframe.CompareTo(oMinTimeframe) < 0 Then
                        oMinTimeframe.Initialize(oRule.Timeframe.Periodicity, oRule.Timeframe.Compression, oRule.Timeframe.Periodicity, oRule.Timeframe.Compression, "")
                    End If
                End If
            Next

            Return oMinTimeframe
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    'SetDefaultCustomListProperties 
    ''' <summary>
    ''' Sets the default values for a Custom List
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Private Sub SetDefaultCustomListProperties()
        IsAnalyzed = True
        IsAlwaysAnalyzed = False
        IsEditable = True
        IsDeletable = True
        IsQueryBased = False
        ' "M" makes the list analyzable by Evaluate.
        BasedOn = "M"
        IsViewable = True
        ListType = ILanraFenList.enuListType.enuCustomList
        Count = 0
        Description = ListName
        Script = ""
        UpdateInterval = 300
        UpdatePeriodically = False
        ' ListID and ListName are read here, so set them before calling this method. SQLText
        ' uses msListID unquoted.
        ParentListID = ListID
        SQLText = "([Symbols].[Symbol] IN (" & _
                "SELECT [Symbol] FROM [ScanSymbols] WHERE [ScanId]=" & msListID & "))"

        'default list's sort properties
        SetDefaultSortProperties()
    End Sub

    'SetDefaultSortProperties
    ''' <summary>
    ''' Sets the sort specific default values for a List
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Public Sub SetDefaultSortProperties()
        Dim sNativeInfo As String = String.Empty
        Try
            ' By default, lists rank by AVG(C,10)*AVG(V,10) and keep the top 30 in descending
            ' order.
            SortCriteria = New CCriteriaRule("AVG(C,10)*AVG(V,10)", "", enuCriteriaRuleType.enuTechnicalFormula)
            TopSymbolsCount = 30
            SortOrder = "DESC"
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    'SetDefaultSystemListProperties 
    ''' <summary>
    ''' Sets the default values for a System List
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Private Sub SetDefaultSystemListProperties()
        IsAnalyzed = True
        IsAlwaysAnalyzed = False
        IsEditable = False
        IsDeletable = False
        ' Query-based with BasedOn "F", so Evaluate only counts the matches.
        IsQueryBased = True
        IsViewable = False
        BasedOn = "F"
        ListType = ILanraFenList.enuListType.enuSystemList
        Count = 0
        Description = ListName
        Script = ""
        UpdateInterval = 300
        UpdatePeriodically = False
        ParentListID = ListID
        SQLText = "([Symbols].[Symbol] IN (" & _
                "SELECT [Symbol] FROM [ScanSymbols] WHERE [ScanId]=" & msListID & "))"
    End Sub


    'SetDefaultOmniVestListProperties -- EXPIRED
    ''' <summary>
    ''' Sets the default values for an OmniVest List
    ''' </summary>
    ''' <remarks>
    ''' Deprecate
    ''' Not ready to deprecate; awaiting inspection of code
    ''' only used within VBA 
    ''' @Preconditions: None
    ''' @Postconditions: A new OmniVest list will be created with default properties
    ''' </remarks>
    Public Sub SetDefaultOmniVestListProperties()
        Dim sNativeInfo As String = String.Empty
        Try
            IsAnalyzed = False
            IsAlwaysAnalyzed = False
            IsEditable = False
            IsDeletable = False
            IsQueryBased = True
            IsViewable = False
            BasedOn = "U"
            ListType = ILanraFenList.enuListType.enuOmniVest
            Count = 0
            Description = ListName
            Script = ""
            UpdateInterval = 300
            UpdatePeriodically = False
            ParentListID = ListID
            SQLText = String.Format("[StaticLists] Like '*|{0}|*'", SQLFixup(ListID))
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub


    'SetDefaultDalrizaListProperties -- EXPIRED
    ''' <summary>
    ''' Sets the default values for the Dalriza List
    ''' </summary>
    ''' <remarks>
    ''' Deprecate
    ''' Not ready to deprecate; awaiting inspection of code
    ''' only used within VBA 
    ''' @Preconditions: None
    ''' @Postconditions: A new Dalriza list will be created with default properties
    ''' </remarks>
    Private Sub SetDefaultDalrizaListProperties()
        IsAnalyzed = True
        IsAlwaysAnalyzed = False
        IsEditable = False
        IsDeletable = False
        IsQueryBased = False
        IsViewable = True
        BasedOn = "M"
        ListType = ILanraFenList.enuListType.enuSystemList
        Count = 0
        Description = ListName
        Script = ""
        UpdateInterval = 300
        UpdatePeriodically = False
        ParentListID = ListID
        SQLText = "([Symbols].[Symbol] IN (" & _
                "SELECT [Symbol] FROM [ScanSymbols] WHERE [ScanId]=" & msListID & "))"
    End Sub

    'SetDefaultStaticListProperties 
    ''' <summary>
    ''' Sets the default values for a Static List
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Private Sub SetDefaultStaticListProperties()
        IsAnalyzed = True
        ' Always analyzed forces IsAnalyzed to True, while BasedOn "U" keeps Evaluate from
        ' running on the list.
        IsAlwaysAnalyzed = True
        IsEditable = True
        IsDeletable = True
        IsQueryBased = True
        IsViewable = False
        BasedOn = "U"
        ListType = ILanraFenList.enuListType.enuStaticSymbolList
        Count = 0
        Description = ListName
        Script = ""
        UpdateInterval = 300
        UpdatePeriodically = False
        ParentListID = ListID
        ' The Jet LIKE pattern with * wildcards tests membership in a pipe-delimited field: ID
        ' 12 matches "|3|12|" but not "|112|".
        SQLText = String.Format("[StaticLists] Like '*|{0}|*'", SQLFixup(ListID))
    End Sub

    'SetDefaultGroupListProperties 
    ''' <summary>
    ''' Sets the default values for a custom Group List
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Private Sub SetDefaultGroupListProperties()
        IsAnalyzed = False
        IsAlwaysAnalyzed = False
        IsEditable = True
        IsDeletable = True
        IsQueryBased = False
        IsViewable = False
        ' BasedOn "G" makes the list not analyzable.
        BasedOn = "G"
        ListType = ILanraFenList.enuListType.enuCustomGroup
        Count = 0
        Description = ListName
        Script = ""
        UpdateInterval = 300
        UpdatePeriodically = False
        ParentListID = ListID
        SQLText = String.Format("[StaticLists] Like '*|{0}|*'", SQLFixup(ListID))
    End Sub

#End Region

#Region " Private Methods "

    'ResolveSymbol 
    ''' <summary>
    ''' Resolves a Symbol (private method within mgrsymdta)
    ''' </summary>
    ''' <param name="tToResolve">Criteria Rule symbol to be resolved (For e.g. HOME, $SUBGROUP, $NYA)</param>
    ''' <param name="tRefSymbol">Symbol in the system list</param>
    ''' <param name="tResolved">Translated output after resolving tToResolve symbol</param>
    ''' <param name="bTranslate">Boolean value to indicate if translation is required or not</param>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    Public Shared Function ResolveSymbol(ByVal tToResolve As TypeSymbol, ByVal tRefSymbol As TypeSymbol, ByRef tResolved As TypeSymbol, ByVal bTranslate As Boolean) As Boolean
        Dim tResolvedMS As tSymbol
        Dim sNativeInfo As String = String.Empty
        Try
            'mark as resolved for functions that varify symbol resolution by error return
            tResolved = tRefSymbol

            'need to translate the passed symbol
            Dim tToResolveMS As tSymbol = tToResolve.ToOTSymbol
            Dim tRefSymbolMS As tSymbol = tRefSymbol.ToOTSymbol
            ' On failure, tResolved stays as the reference symbol.
            If Not goDPMgr.ResolveSymbol(tToResolveMS, tRefSymbolMS, tResolvedMS) Then Return False

            tResolved.FromOTSymbol(tResolvedMS)

            'only translate the related -specific symbols into vendor ones if the user chooses to
            If bTranslate AndAlso (tResolved.nType = enuSymbolType.enuSymbolTypeIndex Or tResolved.nType = enuSymbolType.enuSymbolTypeIndex) Then
                tResolved.sSymbol = VendorSymbol(tResolved.sSymbol, tResolved.sSymbol, tResolved.sSymbol, tResolved.nType)
            End If

            Return True
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    'ResolveSpecialSymbol -- EXPIRED
    ''' <summary>
    ''' Resolves a special symbol  ($INDEX) for a static list.
    ''' </summary>
    ''' <param name="tToResolve">Criteria Rule symbol to be resolved (For e.g. $INDEX, $SECTOR, $SUBGROUP)</param>
    ''' <param name="tRefSymbol">Symbol in the system list</param>
    ''' <param name="tResolved">Translated output after resolving tToResolve symbol</param>
    ''' <returns></returns>
    ''' <remarks>
    ''' Deprecate
    ''' Not ready to deprecate, this method only used with System List Evaluations
    ''' only used within VBA 
    ''' @Preconditions: tToResolve is being compared against system symbol tRefSymbol
    ''' @Postconditions: Returns the resolution of tToResolve (ie SUBGROUP) as related to tRefSymbol (ie HOME)
    ''' </remarks>
    Private Function ResolveSpecialSymbol(ByVal tToResolve As TypeSymbol, ByVal tRefSymbol As TypeSymbol, ByRef tResolved As TypeSymbol) As Boolean

        Dim bResolved As Boolean = True
        Dim tRes As TypeSymbol = tRefSymbol

        ' Trimmed and upper-cased, so "$subgroup " also resolves.
        Select Case tToResolve.sSymbol.ToUpper.Trim
            Case "$INDEX"
                tRes.nType = enuSymbolType.enuSymbolTypeIndex
                ' Exchange names must match exactly; any other exchange leaves $INDEX
                ' unresolved.
                Select Case tRefSymbol.sExchange
                    Case "AMEX" : tRes.sSymbol = "$XAX"
                    Case "NASDAQ", "NASDAQ-BB", "NASDAQ-OTC" : tRes.sSymbol = "$COMPQ"
                    Case "NYSE" : tRes.sSymbol = "$NYA"
                    Case Else
                        bResolved = False
                End Select
                '<TRANSLATION REQUIRED>
            Case "$SECTOR"
                tRes.sSymbol = tRefSymbol.sSector
                tRes.nType = enuSymbolType.enuSymbolTypeGroup
            Case "$GROUP"
                tRes.sSymbol = tRefSymbol.sGroup
                tRes.nType = enuSymbolType.enuSymbolTypeGroup
            Case "$SUBGROUP"
                tRes.sSymbol = tRefSymbol.sSubGroup
                tRes.nType = enuSymbolType.enuSymbolTypeGroup
                'end translation section
            Case Else
                bResolved = False
        End Select

        ' tResolved is left untouched when nothing resolves.
        If bResolved Then
            tResolved = tRes
            Return True
        Else
            Return False
        End If
    End Function

    'SetAttributeAtDatabase 
    ''' <summary>
    ''' Saves4  profile related List attributes (including 'DynamicScanList property) in Cross Lists Database for Existing/Updated Lists
    ''' </summary>
    ''' <param name="sNewValue">Name of the List</param>
    ''' <returns>Boolean value telling whether the list attributes have been successfully saved in the database</returns>
    ''' <remarks>
    ''' </remarks>
    Private Function SetAttributeAtDatabase(ByVal sNewValue As String) As Boolean
        Return True
    End Function

    'IsQuoteBasedRule 
    ''' <summary>
    ''' Determines if a rule is quote based only.
    ''' </summary>
    ''' <param name="oRule">criteria rule to test</param>
    ''' <returns>returns if the rule is based on quote only</returns>
    ''' <remarks>
    '''     Examples:
    '''         CLOSE &lt; 10 IS a quote based rule
    '''         CLOSE_MKT &lt; PREV_HIGH is not a quote based rule
    ''' </remarks>
    Public Function IsQuoteBasedRule(ByVal oRule As CCriteriaRule) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            ' Array.BinarySearch needs this array sorted, so add new names in alphabetical
            ' order.
            Dim asQuoteBasedFields() As String = {"CLOSE", "HIGH", "LOW", "OPEN", "VOLUME"}
            ' Only the three fundamental range rule types can be quote based.
            If oRule.CriteriaRuleType = enuCriteriaRuleType.enuFundamentalRangeBoth Or oRule.CriteriaRuleType = enuCriteriaRuleType.enuFundamentalRangeUpperOnly Or oRule.CriteriaRuleType = enuCriteriaRuleType.enuFundamentalRangeLowerOnly Then
                'convert the given field id to upper case before checking so that any manual user creation of rules is supported
                Dim sFiedlID As String = oRule.FieldShortName.ToUpper
                Return Array.BinarySearch(asQuoteBasedFields, sFiedlID) >= 0
            End If
            Return False
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    'BuildQuoteRuleFormula 
    ''' <summary>
    ''' Builds a truth determining quote based formula.
    ''' </summary>
    ''' <param name="oRule">rule to build technical formula for</param>
    ''' <returns>returns the technical formula of the rule</returns>
    ''' <remarks>
    '''     Builds the following formula If(FIELD >= LOWER GRAPH ## AND FIELD &lt;= UPPER) BuildQuoteRuleFormula the passed criteria rule; does not include preceding text.
    ''' </remarks>
    Public Function BuildQuoteRuleFormula(ByVal oRule As CCriteriaRule) As String
        Dim dataArray() As Double
        Dim sNativeInfo As String = String.Empty
        Try
            'get the lower and upper values as well as making sure all of the data is available
            'to compute these values
            Dim nUpperValue As Double, nLowerValue As Double
            ' Percentages are turned into field values using the field's data points.
            If oRule.IsUsingPercentage Then

                'get the array of datapoints
                Dim oMGR As CSymbolListManager = goSymbolListManager
                oMGR.GetFieldDataPoints(dataArray, oRule.FieldShortName)

                'determine the values which correspond to the percentages input by the user
                nUpperValue = oMGR.GetDataPointValue(dataArray, oRule.UpperValue)
                nLowerValue = oMGR.GetDataPointValue(dataArray, oRule.LowerValue)
            Else
                nUpperValue = oRule.UpperValue
                nLowerValue = oRule.LowerValue
            End If

            'build the formula specific to the type of rule
            Select Case oRule.CriteriaRuleType
                Case enuCriteriaRuleType.enuFundamentalRangeBoth
                    ' For example, "CLOSE >= 5 And CLOSE <= 20".
                    Return oRule.FieldShortName & " >= " & NumericToUS(nLowerValue) & " And " & oRule.FieldShortName & " <= " & NumericToUS(nUpperValue)
                Case enuCriteriaRuleType.enuFundamentalRangeUpperOnly
                    Return oRule.FieldShortName & " <= " & NumericToUS(nUpperValue)
                Case enuCriteriaRuleType.enuFundamentalRangeLowerOnly
                    Return oRule.FieldShortName & " >= " & NumericToUS(nLowerValue)
                Case Else
                    ' Other rule types throw here and end in the handler below.
                    Throw New ApplicationException("Can't build a technical formula for other criteria than fundamental range.")
            End Select
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

#End Region
End Class
