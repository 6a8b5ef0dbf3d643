' Keeps the program's user-written named formulas in memory, split into four sorted lists by
' script type, and mirrors technical formulas to text files that the shared goIDE object compiles.
' GetInstance hands out one shared manager, and Initialize then reads the script files for a given
' type, parses each file's symbol, description and Return expression, and files the result under
' its name. Lookups, name checks and clone or default names search all four lists. Add, edit,
' rename, clone and delete update the file, recompile, change the owning list and then raise the
' matching event. CompileNamedFormula recompiles everything and splits the errors into those for
' one formula and those for other files.
Option Strict Off
Option Explicit On

Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Runtime.InteropServices

Imports EldeLin
Imports EldeLin.modOTError
Imports EldeLin.modLocalize
Imports EldeLin.modMain
Imports OSUtility
Imports OSUtility.modAppUtils
Imports OSEditor
Imports OSIndicators

''' <summary>
''' Nothing stops a caller from using New, but only the instance from GetInstance is shared, so a
''' separately created manager holds its own empty lists until it is initialized.
''' </summary>
Public Class CNamedFormulaMgr

    ''' <summary>
    ''' Shared slot filled on the first GetInstance call and returned by every later one.
    ''' </summary>
    Private Shared moCriteriaLibraryMgr As CNamedFormulaMgr

    ''' <summary>
    ''' Created and initialized on first use by the BuildingBlocksMgr property; only IsReservedName
    ''' reaches it.
    ''' </summary>
    Private moBuildingBlocksMgr As CFormulaBuildingBlocksMgr
    ''' <summary>
    ''' General named formulas; the read paths also fall back to this list for any script type they
    ''' do not list. A SortedList built without a comparer orders and matches keys with the default
    ''' comparer, so keys are case-sensitive, and GetNamedFormula and NameExists add their own
    ''' case-insensitive passes on top. The 10 is only the starting capacity.
    ''' </summary>
    Private mcolNamedFormulaColl As New SortedList(10) 'key = FormulaName; Value = oNamedFormula()
    ''' <summary>
    ''' Market-state formulas, filled by Initialize, AddNamedFormula or CloneNamedFormula when
    ''' called with enuNamedFormulaMarketState.
    ''' </summary>
    Private mcolNamedFormulaMarketStateColl As New SortedList(10) 'key = FormulaName; Value = oNamedFormula()
    ''' <summary>
    ''' Trade-filtering formulas, filled the same way for enuNamedFormulaTradeFiltering.
    ''' </summary>
    Private mcolNamedFormulaTradeFilteringColl As New SortedList(10) 'key = FormulaName; Value = oNamedFormula()
    ''' <summary>
    ''' Trade-ranking formulas, filled the same way for enuNamedFormulaTradeRanking.
    ''' </summary>
    Private mcolNamedFormulaTradeRankingColl As New SortedList(10) 'key = FormulaName; Value = oNamedFormula()

    ''' <summary>
    ''' Set only after an Initialize call finishes loading; PopulateNamedFormulasColl reads it so
    ''' that the invalid-file-name message box appears on the first load only, and later loads for
    ''' other script types just log.
    ''' </summary>
    Private mbIsInitialized As Boolean

    ''' <summary>
    ''' Default name rule for IsValidName, which adds RegexOptions.IgnoreCase: a letter first, then
    ''' letters, digits or underscores. So "Rsi_2" passes while "2Rsi", "My-Avg" and the empty
    ''' string fail; ValidationPattern can replace the rule at run time.
    ''' </summary>
    Private msValidationPattern As String = "^([A-Z][_A-Z0-9]*)$"

    ''' <summary>
    ''' Raised by AddNamedFormula and CloneNamedFormula after the new formula is in its list and, if
    ''' technical, written and compiled.
    ''' </summary>
    Public Event NamedFormulaAdded(ByVal sender As Object, ByVal e As NamedFormulaEventArgs)
    ''' <summary>
    ''' Raised by DeleteNamedFormula after the file, if any, is deleted and the list entry removed.
    ''' </summary>
    Public Event NamedFormulaDeleted(ByVal sender As Object, ByVal e As NamedFormulaEventArgs)
    ''' <summary>
    ''' Raised by EditNamedFormula when the formula text changed.
    ''' </summary>
    Public Event NamedFormulaEdited(ByVal sender As Object, ByVal e As NamedFormulaEventArgs)
    ''' <summary>
    ''' Raised by EditNamedFormula instead of NamedFormulaEdited when the formula text is unchanged,
    ''' even if the symbol did change.
    ''' </summary>
    Public Event NamedFormulaDescChange(ByVal sender As Object, ByVal e As NamedFormulaEventArgs)
    ''' <summary>
    ''' Raised by RenameNamedFormula; the event args carry the formula, already renamed, plus its
    ''' old name.
    ''' </summary>
    Public Event NamedFormulaRenamed(ByVal sender As Object, ByVal e As NamedFormulaEventArgs)

    ''' <summary>
    ''' Returns the live general list, not a copy, so changes a caller makes to it bypass the file
    ''' writes and events of the add, rename and delete methods.
    ''' </summary>
    Public ReadOnly Property NamedFormulaCollection() As SortedList
        Get

            '***************************************************************
            'DESCRIPTION:Collection of all oNamedFormula()
            'PARAMETERS:None
            'RETURNS:   SortedList object
            'MODIFIES:  Nothing
            'CREATED:   7/7/06
            'MODIFICATION HISTORY:
            '***************************************************************
            Dim sNativeInfo As String = String.Empty

            ' The filter calls FilterNativeException, which also fills sNativeInfo for the log
            ' entry. If it accepts the exception, the getter logs it and returns Nothing; if it
            ' declines, the exception propagates to the caller. The same pattern guards most
            ' public members below.
            Try

                NamedFormulaCollection = mcolNamedFormulaColl

            Catch excep As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(excep, Err.Number, Err.Description, excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Live market-state list, handed out by reference like NamedFormulaCollection.
    ''' </summary>
    Public ReadOnly Property NamedFormulaMarketStateCollection() As SortedList
        Get

            '***************************************************************
            'DESCRIPTION:Collection of all oNamedFormula()
            'PARAMETERS:None
            'RETURNS:   SortedList object
            'MODIFIES:  Nothing
            'CREATED:   3/18/2014
            'MODIFICATION HISTORY:
            '***************************************************************
            Dim sNativeInfo As String = String.Empty

            Try

                NamedFormulaMarketStateCollection = mcolNamedFormulaMarketStateColl

            Catch excep As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(excep, Err.Number, Err.Description, excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Live trade-filtering list, handed out by reference.
    ''' </summary>
    Public ReadOnly Property NamedFormulaTradeFilteringCollection() As SortedList
        Get

            '***************************************************************
            'DESCRIPTION:Collection of all oNamedFormula()
            'PARAMETERS:None
            'RETURNS:   SortedList object
            'MODIFIES:  Nothing
            'CREATED:   3/18/2014
            'MODIFICATION HISTORY:
            '***************************************************************
            Dim sNativeInfo As String = String.Empty

            Try

                NamedFormulaTradeFilteringCollection = mcolNamedFormulaTradeFilteringColl

            Catch excep As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(excep, Err.Number, Err.Description, excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Live trade-ranking list, handed out by reference.
    ''' </summary>
    Public ReadOnly Property NamedFormulaTradeRankingCollection() As SortedList
        Get

            '***************************************************************
            'DESCRIPTION:Collection of all oNamedFormula()
            'PARAMETERS:None
            'RETURNS:   SortedList object
            'MODIFIES:  Nothing
            'CREATED:   3/18/2014
            'MODIFICATION HISTORY:
            '***************************************************************
            Dim sNativeInfo As String = String.Empty

            Try

                NamedFormulaTradeRankingCollection = mcolNamedFormulaTradeRankingColl

            Catch excep As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(excep, Err.Number, Err.Description, excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Only the general list is filtered by IsTechnical. For the three other script types the whole
    ''' live list is returned as it is, and any other type gets the whole general list.
    ''' </summary>
    Public ReadOnly Property TechnicalFormulaCollection(ByVal nVBASCriptType As enumVBAScriptType) As SortedList
        Get

            '***************************************************************
            'DESCRIPTION:Collection of all oTechnicalFormula()
            'PARAMETERS:None
            'RETURNS:   SortedList object
            'MODIFIES:  Nothing
            'CREATED:   8/25/06
            'MODIFICATION HISTORY:
            '***************************************************************
            Dim sNativeInfo As String = String.Empty

            Try
                ' A fresh list on each call, so the technical subset is a snapshot: formulas added
                ' later do not appear in it, though the formula objects themselves are shared with
                ' the main list.
                Dim colTechnicalNamedFormulas As New SortedList()
                Dim oNamedFormula As CNamedFormula
                Dim i As Integer

                Select Case nVBASCriptType
                    Case enumVBAScriptType.enuNamedFormulas
                        For i = 0 To mcolNamedFormulaColl.Count - 1
                            ' Option Strict Off lets the Object returned by GetByIndex be assigned
                            ' to a CNamedFormula without a cast; a value of another type would
                            ' fail at run time here.
                            oNamedFormula = mcolNamedFormulaColl.GetByIndex(i)
                            If oNamedFormula.IsTechnical Then
                                ' The subset is keyed by FormulaName rather than by the source
                                ' key, and Add throws if two formulas report the same FormulaName.
                                colTechnicalNamedFormulas.Add(oNamedFormula.FormulaName, oNamedFormula)
                            End If
                        Next

                        TechnicalFormulaCollection = colTechnicalNamedFormulas
                    Case enumVBAScriptType.enuNamedFormulaMarketState
                        TechnicalFormulaCollection = mcolNamedFormulaMarketStateColl
                    Case enumVBAScriptType.enuNamedFormulaTradeFiltering
                        TechnicalFormulaCollection = mcolNamedFormulaTradeFilteringColl
                    Case enumVBAScriptType.enuNamedFormulaTradeRanking
                        TechnicalFormulaCollection = mcolNamedFormulaTradeRankingColl
                    Case Else
                        ' Reached for any script type not listed above.
                        TechnicalFormulaCollection = mcolNamedFormulaColl
                End Select

            Catch excep As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(excep, Err.Number, Err.Description, excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Builds the complement of the enuNamedFormulas branch of TechnicalFormulaCollection: a new
    ''' list holding only general formulas whose IsTechnical is False. The other three lists are
    ''' never looked at.
    ''' </summary>
    Public ReadOnly Property FundamentalFormulaCollection() As SortedList
        Get

            '***************************************************************
            'DESCRIPTION:Collection of all oFundamentalFormula()
            'PARAMETERS:None
            'RETURNS:   SortedList object
            'MODIFIES:  Nothing
            'CREATED:   8/25/06
            'MODIFICATION HISTORY:
            '***************************************************************
            Dim sNativeInfo As String = String.Empty

            Try
                Dim colFundamentalFormulas As New SortedList()
                Dim oNamedFormula As CNamedFormula
                Dim i As Integer

                For i = 0 To mcolNamedFormulaColl.Count - 1
                    oNamedFormula = mcolNamedFormulaColl.GetByIndex(i)
                    If Not oNamedFormula.IsTechnical Then
                        colFundamentalFormulas.Add(oNamedFormula.FormulaName, oNamedFormula)
                    End If
                Next

                FundamentalFormulaCollection = colFundamentalFormulas

            Catch excep As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(excep, Err.Number, Err.Description, excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Holds upper-cased copies of the general list's keys only, in that list's sorted order. The
    ''' other three lists are not included, and unlike the public properties this getter has no
    ''' error handler.
    ''' </summary>
    Private ReadOnly Property UpperCaseNames() As ArrayList
        Get

            '***************************************************************
            'DESCRIPTION:Collection of all oNamedFormula()
            'PARAMETERS:None
            'RETURNS:   SortedList object
            'MODIFIES:  Nothing
            'CREATED:   7/7/06
            'MODIFICATION HISTORY:
            '***************************************************************
            Dim colUpperFormulaNames As ArrayList
            Dim i As Integer

            colUpperFormulaNames = New ArrayList()
            For i = 0 To mcolNamedFormulaColl.Count - 1
                colUpperFormulaNames.Add(Convert.ToString(mcolNamedFormulaColl.GetKey(i)).ToUpper())
            Next

            UpperCaseNames = colUpperFormulaNames

        End Get
    End Property

    ''' <summary>
    ''' The pattern is read on every IsValidName call, so a new value takes effect at once; a
    ''' malformed pattern makes Regex.IsMatch throw there instead.
    ''' </summary>
    Public Property ValidationPattern() As String
        Get

            '***************************************************************
            'DESCRIPTION:Regular expression pattern
            'PARAMETERS:None
            'RETURNS:  Regular expression pattern
            'MODIFIES:  Nothing
            'CREATED:   11/21/2006
            'MODIFICATION HISTORY:
            '***************************************************************
            Dim sNativeInfo As String = String.Empty

            Try

                ValidationPattern = msValidationPattern

            Catch excep As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(excep, Err.Number, Err.Description, excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As String)

            '***************************************************************
            'DESCRIPTION:Regular expression pattern
            'PARAMETERS:The pattern
            'RETURNS:   Nothing
            'MODIFIES:  msValidationPattern
            'CREATED:   11/21/2006
            'MODIFICATION HISTORY:
            '***************************************************************

            msValidationPattern = Value

        End Set
    End Property

    ''' <summary>
    ''' Created on first access and then initialized for enuNamedFormulas, whatever script type this
    ''' manager was loaded with, so reserved-name checks use that one set of building blocks.
    ''' </summary>
    Private ReadOnly Property BuildingBlocksMgr() As CFormulaBuildingBlocksMgr
        Get

            '***************************************************************
            'DESCRIPTION:Getter for BuildingBlocksMgr object
            'PARAMETERS:None
            'RETURNS:   BuildingBlocksMgr object
            'MODIFIES:  Nothing
            'CREATED:   8/28/06
            'MODIFICATION HISTORY:
            '***************************************************************

            If moBuildingBlocksMgr Is Nothing Then
                moBuildingBlocksMgr = CFormulaBuildingBlocksMgr.GetInstance
                moBuildingBlocksMgr.Initialize(enumVBAScriptType.enuNamedFormulas)
            End If

            BuildingBlocksMgr = moBuildingBlocksMgr

        End Get
    End Property

    ''' <summary>
    ''' Lazily creates the shared manager on the first call and returns the same object afterwards.
    ''' Creating it loads nothing, so Initialize must be called before the lists hold any formulas.
    ''' </summary>
    Public Shared Function GetInstance() As CNamedFormulaMgr
        Dim sNativeInfo As String = String.Empty

        Try
            If moCriteriaLibraryMgr Is Nothing Then
                moCriteriaLibraryMgr = New CNamedFormulaMgr()
            End If

            Return moCriteriaLibraryMgr
        Catch excep As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            ' After a logged exception the function ends without a Return and so yields Nothing.
            EldeLin.modOTError.LogError(excep, Err.Number, Err.Description, excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Loads the files for one script type into the matching list, so each script type needs its
    ''' own call. A repeated call only adds names not already present, so a formula whose file
    ''' changed on disk keeps its old in-memory copy.
    ''' </summary>
    Public Sub Initialize(nVBAScriptType As enumVBAScriptType)

        '***************************************************************
        'DESCRIPTION:Populates and sorts collections(arrays)that
        '            all VBA stuff will be stored in
        'PARAMETERS:None
        'RETURNS:   Nothing
        'MODIFIES:  Nothing
        'CREATED:   6/13/06
        'MODIFICATION HISTORY:
        '***************************************************************
        Dim sNativeInfo As String = String.Empty

        Try

            Call PopulateNamedFormulasColl(nVBAScriptType)

            ' Reached only if loading did not throw, so a failed first load leaves the one-time
            ' message box enabled for the next call. It is set even when no files were found.
            mbIsInitialized = True

        Catch excep As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(excep, Err.Number, Err.Description, excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

    ''' <summary>
    ''' Walks the script files CIDE returns for the type and skips any whose base name
    ''' CIDE.IsValidFileName rejects. It parses the rest and adds each parsed formula to the list
    ''' for that type; files that parse to no formula text are dropped without notice. There is no
    ''' error handler here, so a read failure propagates to Initialize and stops the loop, with the
    ''' files already processed staying loaded.
    ''' </summary>
    Private Sub PopulateNamedFormulasColl(ByVal nVBAScriptType As enumVBAScriptType)

        '***************************************************************
        'DESCRIPTION:Populates NamedFormulas collection with all
        '            NamedFormulas
        'PARAMETERS:None
        'RETURNS:   Nothing
        'MODIFIES:  Nothing
        'CREATED:   5/16/06
        'MODIFICATION HISTORY:
        '***************************************************************
        Dim sFiles() As String
        Dim sCurrFile As String
        'Note: Indicator is a class in VBA stuff, but it is represented by a oNamedFormula object in NamedFormula VBA
        Dim oNamedFormula As CNamedFormula
        ' Starts as Nothing; VB string concatenation treats Nothing as empty, so the first +=
        ' yields just the file name and its separator.
        Dim sFilesNotLoaded As String

        sFiles = CIDE.GetScriptFiles(nVBAScriptType)

        ' A Nothing result from GetScriptFiles leaves the lists unchanged and shows no message.
        If Not sFiles Is Nothing Then
            For Each sCurrFile In sFiles
                If CIDE.IsValidFileName(System.IO.Path.GetFileNameWithoutExtension(sCurrFile)) Then
                    ' oNamedFormula is assigned only when the parse succeeds, and only then is it
                    ' added. A name already in the list is dropped by AddNamedFormulaToCollection.
                    If CreateNamedFormulaFromFile(sCurrFile, oNamedFormula) Then
                        'Add strat to our collection
                        Call AddNamedFormulaToCollection(nVBAScriptType, oNamedFormula)
                    End If
                Else
                    'This is an invalid .Net file name
                    sFilesNotLoaded += System.IO.Path.GetFileName(sCurrFile) & "; "
                    ' Each rejected file is both logged on its own and collected for the single
                    ' message box below.
                    Log(System.IO.Path.GetFileName(sCurrFile) & " the name of this NamedFormula is a invalid .Net file name. Thus it is not loaded.")
                End If
            Next

            If Not mbIsInitialized Then
                ' A length above two means at least one name plus its "; " separator, which the
                ' next line trims: "x.txt; y.txt; " becomes "x.txt; y.txt".
                If Not sFilesNotLoaded Is Nothing AndAlso sFilesNotLoaded.Length > 2 Then
                    sFilesNotLoaded = sFilesNotLoaded.Substring(0, sFilesNotLoaded.Length - 2)
                    System.Windows.Forms.MessageBox.Show(TL(String.Format("These files '{0}' have invalid file names and are not loaded", sFilesNotLoaded)), "Files Not Loaded", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Adds the formula under its FormulaName to the list for the script type. A name already
    ''' present is left as it is, and a script type other than the four listed stores nothing. The
    ''' result is True in every case, so callers cannot tell from it whether the formula was stored.
    ''' </summary>
    Private Function AddNamedFormulaToCollection(ByVal nVBAScriptType As enumVBAScriptType, ByVal oNamedFormula As CNamedFormula) As Boolean
        Select Case nVBAScriptType
            Case enumVBAScriptType.enuNamedFormulas
                If Not mcolNamedFormulaColl.Contains(oNamedFormula.FormulaName) Then
                    mcolNamedFormulaColl.Add(oNamedFormula.FormulaName, oNamedFormula)
                End If
            Case enumVBAScriptType.enuNamedFormulaMarketState
                If Not mcolNamedFormulaMarketStateColl.Contains(oNamedFormula.FormulaName) Then
                    mcolNamedFormulaMarketStateColl.Add(oNamedFormula.FormulaName, oNamedFormula)
                End If
            Case enumVBAScriptType.enuNamedFormulaTradeFiltering
                If Not mcolNamedFormulaTradeFilteringColl.Contains(oNamedFormula.FormulaName) Then
                    mcolNamedFormulaTradeFilteringColl.Add(oNamedFormula.FormulaName, oNamedFormula)
                End If
            Case enumVBAScriptType.enuNamedFormulaTradeRanking
                If Not mcolNamedFormulaTradeRankingColl.Contains(oNamedFormula.FormulaName) Then
                    mcolNamedFormulaTradeRankingColl.Add(oNamedFormula.FormulaName, oNamedFormula)
                End If
        End Select
        Return True
    End Function

    Private Function GetOwningCollection(ByVal oNamedFormula As CNamedFormula) As SortedList
        ' Finds the list that holds this exact formula object. IndexOfValue compares values, not
        ' keys, so the search still works after RenameNamedFormula has changed FormulaName. The
        ' New SortedList() {...} expression is an array of the four lists, searched with the
        ' general list first.
        For Each colNamedFormula As SortedList In New SortedList() {mcolNamedFormulaColl, mcolNamedFormulaMarketStateColl, mcolNamedFormulaTradeFilteringColl, mcolNamedFormulaTradeRankingColl}
            If colNamedFormula.IndexOfValue(oNamedFormula) >= 0 Then
                Return colNamedFormula
            End If
        Next
        ' A formula found in no list falls back to the general list; SortedList.Remove on a key
        ' that list lacks then does nothing.
        Return mcolNamedFormulaColl
    End Function

    ''' <summary>
    ''' Parses one script file into a new CNamedFormula, passed back through oNamedFormula, and
    ''' returns True only when a name and non-empty formula text were found. Lines starting with the
    ''' "'#Symbol: " and "'#Description: " markers supply those two fields, and a later line with
    ''' the same marker overwrites an earlier one. The formula text starts at a line beginning with
    ''' "Return ".
    ''' </summary>
    Private Function CreateNamedFormulaFromFile(ByVal sFullPath As String, ByRef oNamedFormula As CNamedFormula) As Boolean

        '***************************************************************
        'DESCRIPTION:Read NamedFormula attributes from file
        'PARAMETERS:sFullPath - Path where NamedFormula is stored
        '           oNamedFormula - tmp NamedFormula
        'RETURNS:   Nothing
        'MODIFIES:  oNamedFormula
        'CREATED:   5/16/06
        'MODIFICATION HISTORY:
        '***************************************************************
        Dim myfile As System.IO.StreamReader
        Dim sCurrLine As String
        Dim sFormulaName As String
        Dim sFormulaText As String
        Dim sDescription As String
        Dim sFormulaSymbol As String
        Dim nStartIndex As Integer
        Dim bReturnFound As Boolean

        ' No Try here, so an open or read error propagates to PopulateNamedFormulasColl.
        myfile = System.IO.File.OpenText(sFullPath)
        sCurrLine = ""
        sFormulaName = ""
        sFormulaText = ""
        sDescription = ""
        sFormulaSymbol = ""

        ' The name comes from the path, not from the file content: the part after the last
        ' backslash minus the last four characters, so "...\RSI2.txt" gives "RSI2". A path with no
        ' backslash starts at index 0, because LastIndexOf returns -1.
        nStartIndex = sFullPath.LastIndexOf("\"c) + 1
        sFormulaName = sFullPath.Substring(nStartIndex, sFullPath.Length - nStartIndex - 4)

        Do While myfile.Peek() >= 0
            'Read a line
            sCurrLine = myfile.ReadLine()

            'Get formula symbol
            If sCurrLine.StartsWith("'#Symbol: ") Then
                ' 10 is the length of the "'#Symbol: " marker, so only the text after the marker
                ' and its space is kept.
                sFormulaSymbol = sCurrLine.Substring(10)
                'Get description
            ElseIf sCurrLine.StartsWith("'#Description: ") Then
                ' 15 is the length of the "'#Description: " marker.
                sDescription = sCurrLine.Substring(15)
                'Formula text
            ElseIf sCurrLine.StartsWith("Return ") Then
                ' 7 skips "Return ". A trailing " _" line continuation is replaced with a line
                ' break, so "Return a + _" followed by a line "b" yields "a +", CRLF, "b".
                sFormulaText = sCurrLine.Substring(7)
                If sFormulaText.EndsWith(" _") Then
                    sFormulaText = sFormulaText.Substring(0, sFormulaText.Length - 2) & vbCrLf
                End If
                bReturnFound = True
            ElseIf bReturnFound Then
                ' bReturnFound stays on once set, so every later line that matches neither marker
                ' nor "Return " is appended. A line ending in " _" adds its text plus a line
                ' break; any other line is joined directly.
                If sCurrLine.EndsWith(" _") Then
                    sFormulaText &= sCurrLine.Substring(0, sCurrLine.Length - 2) & vbCrLf
                Else
                    sFormulaText &= sCurrLine
                End If
            End If
        Loop

        myfile.Close()

        ' A file with no Return line, or with nothing after "Return ", fails here and is skipped
        ' by the caller.
        If sFormulaName.Length > 0 AndAlso sFormulaText IsNot Nothing AndAlso sFormulaText.Length > 0 Then
            ' The full path is kept on the formula so that edit, rename and delete can find its
            ' file later.
            oNamedFormula = New CNamedFormula(sFullPath, sFormulaName, sFormulaText, sDescription, sFormulaSymbol)
            CreateNamedFormulaFromFile = True
        Else
            CreateNamedFormulaFromFile = False
        End If

    End Function

    ''' <summary>
    ''' Looks a name up in all four lists, in the order general, market state, trade filtering,
    ''' trade ranking, and returns the first match or Nothing. Within each list an exact key match
    ''' is tried first, then a case-insensitive scan, so "rsi2" finds "RSI2". A general formula wins
    ''' over a same-named one in a later list.
    ''' </summary>
    Public Function GetNamedFormula(ByVal sFormulaName As String) As OSVBA.CNamedFormula

        '***************************************************************
        'DESCRIPTION:Returns oNamedFormula from collection
        'PARAMETERS:sFormulaName - Name of NamedFormula to retrieve
        'RETURNS:   oNamedFormula
        'MODIFIES:  Nothing
        'CREATED:   5/16/06
        'MODIFICATION HISTORY:
        '***************************************************************
        Dim sNativeInfo As String = String.Empty

        Try

            Dim oNamedFormula As CNamedFormula = Nothing

            'Loop thru all strategy types
            For Each nVBAScriptType As enumVBAScriptType In New enumVBAScriptType() {enumVBAScriptType.enuNamedFormulas, enumVBAScriptType.enuNamedFormulaMarketState, enumVBAScriptType.enuNamedFormulaTradeFiltering, enumVBAScriptType.enuNamedFormulaTradeRanking}
                Dim colNamedFormula As SortedList
                Select Case nVBAScriptType
                    Case enumVBAScriptType.enuNamedFormulas
                        colNamedFormula = mcolNamedFormulaColl
                    Case enumVBAScriptType.enuNamedFormulaMarketState
                        colNamedFormula = mcolNamedFormulaMarketStateColl
                    Case enumVBAScriptType.enuNamedFormulaTradeFiltering
                        colNamedFormula = mcolNamedFormulaTradeFilteringColl
                    Case enumVBAScriptType.enuNamedFormulaTradeRanking
                        colNamedFormula = mcolNamedFormulaTradeRankingColl
                    Case Else
                        colNamedFormula = mcolNamedFormulaColl
                End Select

                ' Empty lists are skipped before either lookup.
                If Not colNamedFormula Is Nothing AndAlso colNamedFormula.Count > 0 Then
                    ' ContainsKey uses the list's own comparer, so this branch hits only on a
                    ' case-sensitive match; the loop below covers the rest.
                    If colNamedFormula.ContainsKey(sFormulaName) Then
                        oNamedFormula = colNamedFormula.Item(sFormulaName)
                    Else
                        For i As Integer = 0 To colNamedFormula.Count - 1
                            ' String.Compare with True ignores case. The scan is linear, so a
                            ' lookup that misses the exact key costs one pass over the list.
                            If String.Compare(Convert.ToString(colNamedFormula.GetKey(i)), sFormulaName, True) = 0 Then
                                oNamedFormula = colNamedFormula.GetByIndex(i)
                                Exit For
                            End If
                        Next
                    End If

                    ' oNamedFormula starts as Nothing and is set only on a hit, so the method
                    ' returns at the first list that matches.
                    If Not oNamedFormula Is Nothing Then
                        Return oNamedFormula
                    End If
                End If

            Next

            Return Nothing

        Catch excep As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(excep, Err.Number, Err.Description, excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Concatenates the keys of the four lists in the order general, market state, trade filtering,
    ''' trade ranking. Each block is sorted by its own list but the whole result is not, and a name
    ''' held in two lists appears twice; NameExists sorts the result before searching it.
    ''' </summary>
    Public Function GetAllNames() As ArrayList

        '***************************************************************
        'DESCRIPTION:Returns list of all NamedFormulas Names 
        'PARAMETERS:None
        'RETURNS:   The entire collection of NamedFormulas Names
        'MODIFIES:  Nothing
        'CREATED:   5/16/06
        'MODIFICATION HISTORY:
        '***************************************************************
        Dim sNativeInfo As String = String.Empty

        Try

            Dim aryNames As New ArrayList()

            For i As Integer = 0 To mcolNamedFormulaColl.Count - 1
                aryNames.Add(Convert.ToString(mcolNamedFormulaColl.GetKey(i)))
            Next

            For i As Integer = 0 To mcolNamedFormulaMarketStateColl.Count - 1
                aryNames.Add(Convert.ToString(mcolNamedFormulaMarketStateColl.GetKey(i)))
            Next

            For i As Integer = 0 To mcolNamedFormulaTradeFilteringColl.Count - 1
                aryNames.Add(Convert.ToString(mcolNamedFormulaTradeFilteringColl.GetKey(i)))
            Next

            For i As Integer = 0 To mcolNamedFormulaTradeRankingColl.Count - 1
                aryNames.Add(Convert.ToString(mcolNamedFormulaTradeRankingColl.GetKey(i)))
            Next

            GetAllNames = aryNames

        Catch excep As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(excep, Err.Number, Err.Description, excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Only the general list is scanned, so formulas in the other three lists never appear here,
    ''' whatever their IsTechnical value.
    ''' </summary>
    Public Function GetTechnicalNames() As ArrayList
        Dim sNativeInfo As String = String.Empty

        Try

            Dim aryTechnicalNames As New ArrayList()

            For i As Integer = 0 To mcolNamedFormulaColl.Count - 1
                ' DirectCast requires each value to be a CNamedFormula; anything else would throw
                ' InvalidCastException here.
                If DirectCast(mcolNamedFormulaColl.GetByIndex(i), CNamedFormula).IsTechnical Then
                    aryTechnicalNames.Add(Convert.ToString(mcolNamedFormulaColl.GetKey(i)))
                End If
            Next

            GetTechnicalNames = aryTechnicalNames

        Catch excep As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(excep, Err.Number, Err.Description, excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Complement of GetTechnicalNames, again over the general list only.
    ''' </summary>
    Public Function GetFundamentalNames() As ArrayList
        Dim sNativeInfo As String = String.Empty

        Try

            Dim aryFundamentalNames As New ArrayList()

            For i As Integer = 0 To mcolNamedFormulaColl.Count - 1
                If Not DirectCast(mcolNamedFormulaColl.GetByIndex(i), CNamedFormula).IsTechnical Then
                    aryFundamentalNames.Add(Convert.ToString(mcolNamedFormulaColl.GetKey(i)))
                End If
            Next

            GetFundamentalNames = aryFundamentalNames

        Catch excep As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(excep, Err.Number, Err.Description, excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Writes sNewText to sFileName, replacing any file of that name, then recompiles the lists
    ''' project through goIDE. Any exception in writing or compiling is swallowed and gives False.
    ''' False does not mean the file is unwritten, because a compile failure happens after the file
    ''' is closed.
    ''' </summary>
    Private Function OutputToNewFile(ByVal sFileName As String, ByVal sNewText As String) As Boolean

        '***************************************************************
        'DESCRIPTION:Outputs string to new text file
        'PARAMETERS:sFileName - Name of file to create
        '           sNewText - New file contents
        'RETURNS:   True if successful, false if not
        'MODIFIES:  Nothing
        'CREATED:   3/6/06
        'MODIFICATION HISTORY:
        '***************************************************************
        Dim tmpFile As System.IO.FileStream
        Dim nFileData() As Byte

        Try

            tmpFile = System.IO.File.Create(sFileName)

            'write info into the file
            With New System.Text.UTF8Encoding(True)
                ' GetBytes returns only the encoded characters; the constructor's True flag
                ' affects the preamble returned by GetPreamble, which is not written here.
                nFileData = .GetBytes(sNewText)
            End With

            tmpFile.Write(nFileData, 0, nFileData.Length)

            ' Closing flushes the stream, so the file is complete on disk before the compile below
            ' runs.
            tmpFile.Close()

            'Compile the newly created or modified file
            goIDE.Compile(enuVBACompileProject.enuCompileLists, "", False, False, False, True, DateTime.MinValue, "")

        Catch
            OutputToNewFile = False
            Exit Function
        End Try

        OutputToNewFile = True

    End Function

    ''' <summary>
    ''' Case-insensitive test of the name against the names in all four lists.
    ''' </summary>
    Public Function NameExists(ByVal sFormulaName As String) As Boolean

        '***************************************************************
        'DESCRIPTION:
        'PARAMETERS:sFormulaName - Name of NamedFormula to check
        'RETURNS:   True or False
        'MODIFIES:  Nothing
        'CREATED:   8/25/06
        'MODIFICATION HISTORY:
        '***************************************************************
        Dim sNativeInfo As String = String.Empty

        Try

            Dim aryNames As ArrayList = GetAllNames
            ' BinarySearch is valid only on a list sorted with the same comparer, so the list is
            ' first sorted with CaseInsensitiveComparer; GetAllNames' own order is per list and
            ' case-sensitive. A non-negative index means found, so "rsi2" matches "RSI2".
            aryNames.Sort(New CaseInsensitiveComparer)
            NameExists = aryNames.BinarySearch(sFormulaName, New CaseInsensitiveComparer) >= 0

        Catch excep As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(excep, Err.Number, Err.Description, excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Checks only the name's form against ValidationPattern, ignoring case; existing names and
    ''' reserved names are the job of NameExists and IsReservedName.
    ''' </summary>
    Public Function IsValidName(ByVal sFormulaName As String) As Boolean

        '***************************************************************
        'DESCRIPTION:
        'PARAMETERS:sFormulaName - Name being checked
        'RETURNS:   True if valid, false if not
        'MODIFIES:  Nothing
        'CREATED:   5/16/06
        'MODIFICATION HISTORY:
        '***************************************************************
        Dim sNativeInfo As String = String.Empty

        Try

            IsValidName = Regex.IsMatch(sFormulaName, ValidationPattern, RegexOptions.IgnoreCase)

        Catch excep As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(excep, Err.Number, Err.Description, excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    Public Function IsReservedName(ByVal sFormulaName As String, ByRef sExistsInCategory As String) As Boolean
        Dim sNativeInfo As String = String.Empty

        ' Delegates to the building-blocks manager with True as the second argument;
        ' sExistsInCategory is passed ByRef, so whatever that manager sets reaches the caller.
        Try

            'Check if name is in the array of names
            Return BuildingBlocksMgr.NameExists(sFormulaName, True, sExistsInCategory)

        Catch excep As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(excep, Err.Number, Err.Description, excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    Public Function GetCloneName(ByVal sOrigFormulaName As String, ByVal nVBAScriptType As enumVBAScriptType) As String

        '***************************************************************
        'DESCRIPTION:Returns clone name for formula specified
        'PARAMETERS:sOrigFormulaName - Original(base)formula name
        'RETURNS:   Clone name
        'MODIFIES:  Nothing
        'CREATED:   8/25/06
        'MODIFICATION HISTORY:
        '***************************************************************
        Dim sNativeInfo As String = String.Empty

        Try
            Dim sTestName As String
            Dim sFileName As String
            Dim nCounter As Integer

            nCounter = 1

            ' Keeps "{0}" for String.Format below and puts the script directory after a "\VBA"
            ' prefix, giving the same path shape as GetFilePath but without creating the
            ' directory.
            sFileName = "\VBA" & CIDE.GetScriptDirectory(nVBAScriptType, "") & "\{0}.txt"

            ' nCounter starts at 1 and is raised before the first test, so candidates run name2,
            ' name3, and so on. For "RSI" with "RSI2" already listed, the result is "RSI3". A
            ' candidate is rejected if any list holds it, ignoring case, or if a file of that name
            ' exists in the type's script directory.
            Do
                nCounter = nCounter + 1
                sTestName = sOrigFormulaName & nCounter
            Loop While Me.NameExists(sTestName) OrElse FileExists(UserAppPath & String.Format(sFileName, sTestName))

            ' Rebuilt from nCounter, which still holds the number of the last candidate tried, so
            ' it equals that sTestName.
            GetCloneName = sOrigFormulaName & nCounter

        Catch excep As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(excep, Err.Number, Err.Description, excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Builds UserAppPath &amp; "\VBA" &amp; script directory &amp; "\" &amp; name &amp; ".txt".
    ''' The directory is created if missing, so even a path computed only for a check leaves the
    ''' directory behind.
    ''' </summary>
    Private Function GetFilePath(ByVal sFormulaName As String, ByVal nVBAScriptType As enumVBAScriptType) As String

        '***************************************************************
        'DESCRIPTION:Path where NamedFormula definition will be stored
        'PARAMETERS:sFormulaName - Name of NamedFormula
        'RETURNS:   Path of NamedFormula file
        'MODIFIES:  Nothing
        'CREATED:   5/16/06
        'MODIFICATION HISTORY:
        '***************************************************************

        Dim sDirectoryPath As String

        sDirectoryPath = UserAppPath & "\VBA" & CIDE.GetScriptDirectory(nVBAScriptType, "")

        If Not DirectoryExists(sDirectoryPath) Then
            ' CreateDirectory also creates any missing parent folders.
            System.IO.Directory.CreateDirectory(sDirectoryPath)
        End If

        Return sDirectoryPath & "\" & sFormulaName & ".txt"

    End Function

    Public Function GetDefaultName(ByVal sDefaultName As String) As String

        '***************************************************************
        'DESCRIPTION:Returns default name to be used by a new NamedFormula
        'PARAMETERS:sDefaultName - Default NamedFormula name
        'RETURNS:   Default name for new NamedFormula
        'MODIFIES:  Nothing
        'CREATED:   5/16/06
        'MODIFICATION HISTORY:
        '***************************************************************
        Dim sNativeInfo As String = String.Empty
        Dim nCounter As Integer
        Dim sFormulaName As String

        ' Unlike GetCloneName, this tries the bare default first and numbers from 1: with
        ' "Formula" and "Formula1" taken, the result is "Formula2". Only in-memory names are
        ' checked, ignoring case, not files on disk.
        Try

            'Set base
            sFormulaName = sDefaultName

            'Increment until we find a script name that doesn't already exist
            Do While Me.NameExists(sFormulaName)
                nCounter = nCounter + 1
                sFormulaName = sDefaultName & nCounter.ToString()
            Loop

            'Name we found works
            GetDefaultName = sFormulaName

        Catch excep As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(excep, Err.Number, Err.Description, excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Wraps the parts in a CNamedFormula with an empty file path and hands it to the other
    ''' overload, which sets the path and does all the checks.
    ''' </summary>
    Public Function AddNamedFormula(ByVal sFormulaName As String, ByVal sFormulaText As String, ByVal sDescription As String, ByVal sSymbol As String, ByVal nVBAScriptType As enumVBAScriptType) As Boolean

        '***************************************************************
        'DESCRIPTION:Adds new oNamedFormula to collection and
        '            BuildingBlocksMgr collection
        'PARAMETERS:sFormulaName - Name of newly added NamedFormula
        '           sFormulaText - Text for NamedFormula
        '           sDescription - Description of new NamedFormula
        'RETURNS:   True if successful, False if not
        'MODIFIES:  Nothing
        'CREATED:   5/16/06
        'MODIFICATION HISTORY:
        '***************************************************************
        Dim sNativeInfo As String = String.Empty

        Try

            Dim oNamedFormula As New CNamedFormula("", sFormulaName, sFormulaText, sDescription, sSymbol)

            Return AddNamedFormula(nVBAScriptType, oNamedFormula)

        Catch excep As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(excep, Err.Number, Err.Description, excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Accepts the formula only when its name matches ValidationPattern, no file of that name
    ''' exists in the type's directory, and no list already holds the name, ignoring case. A
    ''' technical formula is then written and compiled, while a non-technical one is kept in memory
    ''' only, with no file. The formula goes into the list for nVBAScriptType and NamedFormulaAdded
    ''' is raised.
    ''' </summary>
    Public Function AddNamedFormula(ByVal nVBAScriptType As enumVBAScriptType, ByVal oNamedFormula As CNamedFormula) As Boolean

        '***************************************************************
        'DESCRIPTION:Adds new oNamedFormula to collection and
        '            BuildingBlocksMgr collection
        'PARAMETERS:oNamedFormula - parent NamedFormula to add
        'RETURNS:   True if successful, False if not
        'MODIFIES:  Nothing
        'CREATED:   12/27/06
        'MODIFICATION HISTORY:
        '***************************************************************
        Dim sNativeInfo As String = String.Empty

        Try
            Dim sFilePath As String

            'Set NamedFormula file path
            sFilePath = GetFilePath(oNamedFormula.FormulaName, nVBAScriptType)
            ' FilePath is set before the checks, so the caller's object carries the computed path
            ' even when False is returned, and GetFilePath may already have created the directory.
            oNamedFormula.FilePath = sFilePath

            If Not Me.IsValidName(oNamedFormula.FormulaName) OrElse FileExists(sFilePath) Then
                AddNamedFormula = False
                Exit Function
            End If

            ' Rejects names held in any of the four lists, including lists of other script types,
            ' and case variants such as "rsi2" against "RSI2".
            If NameExists(oNamedFormula.FormulaName) Then
                AddNamedFormula = False
                Exit Function
            End If

            'Create and compile
            If oNamedFormula.IsTechnical AndAlso Not OutputToNewFile(sFilePath, oNamedFormula.CreateFileText) Then
                ' Only technical formulas get a file. If writing or compiling fails, nothing is
                ' added and no event fires, though the file may already be on disk.
                AddNamedFormula = False
                Exit Function
            End If

            'Add to our collection
            Call AddNamedFormulaToCollection(nVBAScriptType, oNamedFormula)

            ' Raised only after the list holds the formula, so handlers that look it up by name
            ' will find it.
            RaiseEvent NamedFormulaAdded(Me, New NamedFormulaEventArgs(oNamedFormula))

            AddNamedFormula = True

        Catch excep As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(excep, Err.Number, Err.Description, excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Forwards by name, so the object passed in is used only for its FormulaName; the edit lands
    ''' on whatever GetNamedFormula finds for that name.
    ''' </summary>
    Public Function EditNamedFormula(ByVal oNamedFormula As CNamedFormula, ByVal sNewFormulaText As String, ByVal sNewSymbol As String, ByVal sNewDescription As String, ByVal nVBAScriptType As enumVBAScriptType) As Boolean

        '***************************************************************
        'DESCRIPTION:Replaces NamedFormula's formula text with new text
        'PARAMETERS:oNamedFormula - oNamedFormula to modify
        '           sNewFormulaText - The new NamedFormula formula text
        '           sNewDescription - The new NamedFormula description
        'RETURNS:   True if successful, False if not
        'MODIFIES:  oNamedFomula
        'CREATED:   1/4/06
        'MODIFICATION HISTORY:
        '***************************************************************
        Dim sNativeInfo As String = String.Empty

        Try

            Return EditNamedFormula(oNamedFormula.FormulaName, sNewFormulaText, sNewSymbol, sNewDescription, nVBAScriptType)

        Catch excep As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(excep, Err.Number, Err.Description, excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Finds the formula by name across all four lists, overwrites its text, symbol and
    ''' description, and rewrites its file if it is technical. It then raises either
    ''' NamedFormulaDescChange or NamedFormulaEdited. nVBAScriptType is used only to build a path
    ''' when the formula has none yet.
    ''' </summary>
    Public Function EditNamedFormula(ByVal sFormulaName As String, ByVal sNewFormulaText As String, ByVal sNewSymbol As String, ByVal sNewDescription As String, ByVal nVBAScriptType As enumVBAScriptType) As Boolean

        '***************************************************************
        'DESCRIPTION:Replaces NamedFormula's formula text with new text
        'PARAMETERS:oNamedFormula - oNamedFormula to modify
        '           sNewFormulaText - The new NamedFormula formula text
        '           sNewDescription - The new NamedFormula description
        'RETURNS:   True if successful, False if not
        'MODIFIES:  oNamedFomula
        'CREATED:   1/4/06
        'MODIFICATION HISTORY:
        '***************************************************************
        Dim sNativeInfo As String = String.Empty

        Try
            Dim oNamedFormula As CNamedFormula
            Dim bFormulaTextDidNotChange As Boolean

            oNamedFormula = GetNamedFormula(sFormulaName)

            If oNamedFormula Is Nothing Then
                Return False
            End If

            'Update the formula text
            bFormulaTextDidNotChange = String.Compare(oNamedFormula.FormulaText, sNewFormulaText) = 0

            ' The comparison above does not ignore case, so a change of case alone counts as a
            ' text change. Text equality alone picks the event: an unchanged text raises
            ' NamedFormulaDescChange even when only the symbol differs.
            If bFormulaTextDidNotChange Then
                Call String.Compare(oNamedFormula.Description, sNewDescription)
            End If

            ' Assigning sFormulaName back can change only the case of FormulaName, when the lookup
            ' matched ignoring case; the list key is not changed with it.
            oNamedFormula.FormulaName = sFormulaName
            oNamedFormula.FormulaText = sNewFormulaText
            oNamedFormula.Symbol = sNewSymbol
            oNamedFormula.Description = sNewDescription

            'Update the NamedFormula file
            If oNamedFormula.IsTechnical Then

                ' A formula without a stored path gets the standard path for nVBAScriptType.
                If oNamedFormula.FilePath.Length = 0 Then
                    oNamedFormula.FilePath = GetFilePath(oNamedFormula.FormulaName, nVBAScriptType)
                End If

                ' The old file is deleted before writing, although File.Create in OutputToNewFile
                ' would replace it anyway. If the write then returns False, the object already
                ' holds the new values.
                If FileExists(oNamedFormula.FilePath) Then
                    System.IO.File.Delete(oNamedFormula.FilePath)
                End If

                If Not OutputToNewFile(oNamedFormula.FilePath, oNamedFormula.CreateFileText) Then
                    Return False
                End If

            End If

            ' Non-technical formulas reach this point with no file work, so their edit exists in
            ' memory only.
            If bFormulaTextDidNotChange Then
                RaiseEvent NamedFormulaDescChange(Me, New NamedFormulaEventArgs(oNamedFormula))
            Else
                RaiseEvent NamedFormulaEdited(Me, New NamedFormulaEventArgs(oNamedFormula))
            End If

            EditNamedFormula = True

        Catch excep As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(excep, Err.Number, Err.Description, excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Forwards by FormulaName, so the formula removed is the one GetNamedFormula finds for that
    ''' name, which need not be this object.
    ''' </summary>
    Public Function DeleteNamedFormula(ByVal oNamedFormula As CNamedFormula) As Boolean

        '***************************************************************
        'DESCRIPTION:Deletes a oNamedFormula
        'PARAMETERS:oNamedFormula - oNamedFormula to delete
        'RETURNS:   True or False
        'MODIFIES:  Nothing
        'CREATED:   12/27/06
        'MODIFICATION HISTORY:
        '***************************************************************
        Dim sNativeInfo As String = String.Empty

        Try

            Return DeleteNamedFormula(oNamedFormula.FormulaName)

        Catch excep As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(excep, Err.Number, Err.Description, excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Removes the named formula. Its file is deleted and the lists project recompiled only when
    ''' the formula is technical and the file exists. The entry then leaves whichever list holds the
    ''' object, and NamedFormulaDeleted is raised.
    ''' </summary>
    Public Function DeleteNamedFormula(ByVal sFormulaName As String) As Boolean

        '***************************************************************
        'DESCRIPTION:Deletes a oNamedFormula
        'PARAMETERS:oNamedFormula - oNamedFormula to delete
        'RETURNS:   True or False
        'MODIFIES:  Nothing
        'CREATED:   12/27/06
        'MODIFICATION HISTORY:
        '***************************************************************
        Dim sNativeInfo As String = String.Empty

        Try
            Dim oNamedFormula As CNamedFormula

            oNamedFormula = GetNamedFormula(sFormulaName)

            If oNamedFormula Is Nothing Then
                Return False
            End If

            'Delete the NamedFormula file
            If oNamedFormula.IsTechnical AndAlso FileExists(oNamedFormula.FilePath) Then

                ' The file is deleted first, so the recompile below runs without it.
                System.IO.File.Delete(oNamedFormula.FilePath)

                'Compile the newly created or modified file
                goIDE.Compile(enuVBACompileProject.enuCompileLists, "", False, False, False, True, DateTime.MinValue, "")

            End If

            'Remove item from collection
            GetOwningCollection(oNamedFormula).Remove(oNamedFormula.FormulaName)

            ' GetOwningCollection finds the list by object and Remove uses FormulaName as the key.
            ' If that key is absent from the list, Remove does nothing, and the event is still
            ' raised.
            RaiseEvent NamedFormulaDeleted(Me, New NamedFormulaEventArgs(oNamedFormula))

            DeleteNamedFormula = True

        Catch excep As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(excep, Err.Number, Err.Description, excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Forwards by FormulaName to the string overload.
    ''' </summary>
    Public Function RenameNamedFormula(ByVal oNamedFormula As CNamedFormula, ByVal sNewFormulaName As String, ByVal nVBAScriptType As enumVBAScriptType) As Boolean

        '***************************************************************
        'DESCRIPTION:Renames a oNamedFormula
        'PARAMETERS:oNamedFormula - oNamedFormula to delete
        'RETURNS:   True or False
        'MODIFIES:  Nothing
        'CREATED:   1/5/07
        'MODIFICATION HISTORY:
        '***************************************************************
        Dim sNativeInfo As String = String.Empty

        Try

            Return RenameNamedFormula(oNamedFormula.FormulaName, sNewFormulaName, nVBAScriptType)

        Catch excep As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(excep, Err.Number, Err.Description, excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Moves a technical formula's file to the path for the new name and recompiles. It then
    ''' updates the object's name and path and re-keys it in its owning list before raising
    ''' NamedFormulaRenamed. The new name is not checked here against ValidationPattern, NameExists
    ''' or reserved names, so callers must ensure it is acceptable; a key already in the owning list
    ''' makes Add throw.
    ''' </summary>
    Public Function RenameNamedFormula(ByVal sOldFormulaName As String, ByVal sNewFormulaName As String, ByVal nVBAScriptType As enumVBAScriptType) As Boolean

        '***************************************************************
        'DESCRIPTION:Renames a oNamedFormula
        'PARAMETERS:oNamedFormula - oNamedFormula to delete
        'RETURNS:   True or False
        'MODIFIES:  Nothing
        'CREATED:   1/5/07
        'MODIFICATION HISTORY:
        '***************************************************************
        Dim sNativeInfo As String = String.Empty

        Try

            Dim oNamedFormula As CNamedFormula
            Dim sNewFilePath As String

            oNamedFormula = GetNamedFormula(sOldFormulaName)
            ' Computed before the null check, so the target directory is created even when the old
            ' name is not found.
            sNewFilePath = GetFilePath(sNewFormulaName, nVBAScriptType)

            If oNamedFormula Is Nothing Then
                Return False
            End If

            'Rename the NamedFormula file
            If oNamedFormula.IsTechnical Then

                ' File.Move throws when the target already exists or the source is missing, and
                ' that, like a compile failure, returns False. A move that succeeded before a
                ' compile failure leaves the file renamed while the object keeps its old name.
                Try
                    System.IO.File.Move(oNamedFormula.FilePath, sNewFilePath)
                    'Compile the newly created or modified file
                    goIDE.Compile(enuVBACompileProject.enuCompileLists, "", False, False, False, True, DateTime.MinValue, "")
                Catch
                    Return False
                End Try

            End If

            ' Non-technical formulas get the new path too, though no file is moved for them.
            oNamedFormula.FormulaName = sNewFormulaName
            oNamedFormula.FilePath = sNewFilePath

            'Remove from collection
            Dim colOwner As SortedList = GetOwningCollection(oNamedFormula)
            ' FormulaName is already the new name, but GetOwningCollection matches by object, so
            ' the owning list is still found. The old key is removed and the same object re-added
            ' under the new name, which keeps the list sorted by the new key.
            colOwner.Remove(sOldFormulaName)

            'Add to collection with new name
            colOwner.Add(oNamedFormula.FormulaName, oNamedFormula)

            ' The args carry the old name so that handlers can update anything keyed by it.
            RaiseEvent NamedFormulaRenamed(Me, New NamedFormulaEventArgs(oNamedFormula, sOldFormulaName))
            Return True

        Catch excep As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(excep, Err.Number, Err.Description, excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Builds a pathless CNamedFormula from the parts and clones it through the other overload; the
    ''' parts need not belong to a stored formula.
    ''' </summary>
    Public Function CloneNamedFormula(ByVal sOrigFormulaName As String, ByVal sOrigFormulaText As String, ByVal sOrigDescription As String, ByVal sSymbol As String, ByVal nVBAScriptType As enumVBAScriptType) As CNamedFormula

        '***************************************************************
        'DESCRIPTION:Adds new oNamedFormula based on attributes supplied
        'PARAMETERS:sOrigFormulaName - The cloned(parent)NamedFormula name
        '           sOrigFormulaText - The original NamedFormula formula text
        '           sOrigDescription - The original NamedFormula description
        'RETURNS:   Cloned oNamedFormula
        'MODIFIES:  Nothing
        'CREATED:   8/25/06
        'MODIFICATION HISTORY:
        '***************************************************************
        Dim sNativeInfo As String = String.Empty

        Try

            Dim oNamedFormulaOrig As New CNamedFormula("", sOrigFormulaName, sOrigFormulaText, sOrigDescription, sSymbol)

            Return CloneNamedFormula(oNamedFormulaOrig, nVBAScriptType)

        Catch excep As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(excep, Err.Number, Err.Description, excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Makes a copy under a fresh name from GetCloneName, so "RSI" becomes "RSI2" or the next free
    ''' number. It marks the copy editable, deletable and clonable, writes and compiles its file
    ''' when technical, and adds it to the list for nVBAScriptType. It returns the clone, or Nothing
    ''' if the file could not be written or an exception was logged.
    ''' </summary>
    Public Function CloneNamedFormula(ByVal oNamedFormulaOrig As CNamedFormula, ByVal nVBAScriptType As enumVBAScriptType) As CNamedFormula

        '***************************************************************
        'DESCRIPTION:Adds new oNamedFormula based on attributes supplied
        'PARAMETERS:oNamedFormulaOrig - The cloned(parent)oNamedFormula
        'RETURNS:   Cloned oNamedFormula
        'MODIFIES:  Nothing
        'CREATED:   8/25/06
        'MODIFICATION HISTORY:
        '***************************************************************
        Dim sNativeInfo As String = String.Empty

        Try

            Dim oNamedFormula As New CNamedFormula(GetCloneName(oNamedFormulaOrig.FormulaName, nVBAScriptType))
            ' The clone name is given at construction; what CopyTo carries over from the original
            ' is up to CNamedFormula.
            oNamedFormulaOrig.CopyTo(oNamedFormula)

            'Default these attributes
            oNamedFormula.IsEditable = True
            ' These flags are set after CopyTo, so they hold whatever the original had.
            oNamedFormula.IsDeletable = True
            oNamedFormula.IsClonable = True

            'Add to collection
            oNamedFormula.FilePath = GetFilePath(oNamedFormula.FormulaName, nVBAScriptType)
            ' The path is computed for the clone's name and type; a non-technical clone gets the
            ' path but no file.
            If oNamedFormula.IsTechnical AndAlso Not OutputToNewFile(oNamedFormula.FilePath, oNamedFormula.CreateFileText) Then
                Return Nothing
            End If

            'Add to our collection
            Call AddNamedFormulaToCollection(nVBAScriptType, oNamedFormula)

            ' By now the clone is in its list. GetCloneName chose a name absent from every list,
            ' so AddNamedFormulaToCollection did not skip it as a duplicate.
            RaiseEvent NamedFormulaAdded(Me, New NamedFormulaEventArgs(oNamedFormula))

            Return oNamedFormula

        Catch excep As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(excep, Err.Number, Err.Description, excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Recompiles the lists project and sorts the returned errors into those whose file name is
    ''' exactly sFormulaName &amp; ".txt", compared case-sensitively, and those from other files. It
    ''' returns True only when both outputs are empty, so errors in any other formula also give
    ''' False.
    ''' </summary>
    Public Function CompileNamedFormula(ByVal sFormulaName As String, ByRef sCurrentErrors As String, ByRef sOtherErrors As String) As Boolean

        '***************************************************************
        'DESCRIPTION:Compiles oNamedFormula and returns any errors
        'PARAMETERS:sFormulaName - Name of NamedFormula being compiled
        '           sCurrentErrors - NamedFormula specific errors
        '           sOtherErrors - Errors from other NamedFormulas
        'RETURNS:   True or False
        'MODIFIES:  Nothing
        'CREATED:   9/7/06
        'MODIFICATION HISTORY:
        '***************************************************************
        Dim sNativeInfo As String = String.Empty
        Dim sAllCurrentErrors As String
        Dim sLastErrorFileName As String
        Dim oVBAErrorMsg As CIDE.VBAErrorMsg
        Dim nOtherErrorCount As Integer

        Try

            sAllCurrentErrors = ""
            sLastErrorFileName = ""
            sCurrentErrors = ""
            sOtherErrors = ""

            ' goMouse.Busy and goMouse.Done bracket the compile and the sorting of its errors.
            goMouse.Busy()

            'Compile and see what errors come back, if any.
            goIDE.Compile(enuVBACompileProject.enuCompileLists, "", False, False, False, False, DateTime.MinValue, sAllCurrentErrors)

            ' The error text from the compile is parsed by CIDE.GetFailedFileVBAErrorMsg into
            ' messages that carry a file name, a line number and a description.
            For Each oVBAErrorMsg In CIDE.GetFailedFileVBAErrorMsg(sAllCurrentErrors)

                If String.Compare(oVBAErrorMsg.sName, sFormulaName & ".txt") = 0 Then

                    'Prepare the "current error" display
                    sCurrentErrors &= String.Format("{0}Line {1}:{0}{2}{3}", vbTab, oVBAErrorMsg.nLine.ToString, oVBAErrorMsg.sDescription, vbCrLf)

                Else

                    'Keep the errors returned from the compile for other NamedFormulas, but limit to 10
                    '  since, the string could grow large
                    nOtherErrorCount += 1
                    ' nOtherErrorCount is raised before this test, so only other-file errors 1 to
                    ' 9 are written in full. The 10th adds the "Additional errors not shown..."
                    ' note, and the 11th onward add nothing.
                    If nOtherErrorCount < 10 Then

                        'Prepare the "other error" display (from other files)
                        If String.Compare(sLastErrorFileName, oVBAErrorMsg.sName.ToString) <> 0 Then
                            ' A file header is written whenever the file name differs from the
                            ' previous other-file error, with a blank line before every header but
                            ' the first. Errors of one file are therefore grouped only while they
                            ' arrive one after another.
                            If nOtherErrorCount <> 1 Then sOtherErrors &= vbCrLf & vbCrLf
                            sOtherErrors &= String.Format("      -FileName: {0}{1}", oVBAErrorMsg.sName.ToString, vbCrLf)
                        End If
                        sLastErrorFileName = oVBAErrorMsg.sName.ToString

                        ' The format skips index {1}, so the file name argument is not printed on
                        ' this line, and each line has the same tab, "Line n:", tab, description
                        ' shape as the current-file errors.
                        sOtherErrors &= String.Format("{0}Line {2}:{0}{3}{4}", vbTab, oVBAErrorMsg.sName.ToString, oVBAErrorMsg.nLine.ToString, oVBAErrorMsg.sDescription, vbCrLf)
                    ElseIf nOtherErrorCount = 10 Then

                        'If many files have errors, then show something generic rather than all errors
                        sOtherErrors &= vbCrLf & vbTab & "Additional errors not shown..."
                    End If

                End If

            Next

            If sCurrentErrors.Length > 0 Then
                ' The header is added only when this formula had errors, e.g. "      -FileName:
                ' RSI2.txt" on its own line above the error lines.
                sCurrentErrors = String.Format("      -FileName: {0}{1}{2}", sFormulaName & ".txt", vbCrLf, sCurrentErrors)
            End If

            ' True means the whole lists project compiled without errors, not just this formula.
            goMouse.Done()

            'If errors occurred...
            Return (sCurrentErrors.Length = 0 AndAlso sOtherErrors.Length = 0)

        Catch excep As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(excep, Err.Number, Err.Description, excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

End Class
