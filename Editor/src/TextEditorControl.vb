' The script editor control of the suite's Editor library (named by 060_OSVBA and 084_RaltaTra). A text box with the
' editing commands its callers use, and the language lists they read: the script functions of the language assemblies
' (methods marked COTLanguageFunctions, with their CProperty), their signatures, constants and Visual Basic's keywords.
Imports System.IO
Imports System.Reflection

Namespace Document
    ''' <summary>What the editor holds: its text, line count and undo state.</summary>
    Public Class TextDocument
        ''' <summary>
        ''' The document keeps no text of its own; it reads the owning control, so it always shows
        ''' the text box's current content.
        ''' </summary>
        Private ReadOnly moOwner As TextEditorControl
        Private ReadOnly moUndoStack As UndoStack

        Friend Sub New(ByVal oOwner As TextEditorControl)
            moOwner = oOwner
            ' The undo stack is built once here and wraps the same owner, so both objects answer
            ' from one text box.
            moUndoStack = New UndoStack(oOwner)
        End Sub

        Public ReadOnly Property TextContent() As String
            Get
                ' This goes through the control's overridden Text, which falls back to the base
                ' text until the text box exists.
                Return moOwner.Text
            End Get
        End Property

        Public ReadOnly Property TotalNumberOfLines() As Integer
            Get
                ' This counts the entries of TextBox.Lines; an empty text can give zero, a case
                ' ChangeSelectedLines also returns early on.
                Return moOwner.TextBox.Lines.Length
            End Get
        End Property

        Public ReadOnly Property UndoStack() As UndoStack
            Get
                Return moUndoStack
            End Get
        End Property
    End Class

    Public Class UndoStack
        Private ReadOnly moOwner As TextEditorControl
        Friend Sub New(ByVal oOwner As TextEditorControl)
            moOwner = oOwner
        End Sub
        Public ReadOnly Property CanUndo() As Boolean
            Get
                ' Undo availability comes from the text box's own undo buffer, while redo comes
                ' from the text the control saved in Undo.
                Return moOwner.TextBox.CanUndo
            End Get
        End Property
        Public ReadOnly Property CanRedo() As Boolean
            Get
                ' This is True only between an Undo and the next Redo, because Redo clears the
                ' saved text.
                Return moOwner.CanRedo
            End Get
        End Property
    End Class

    Public Class DocumentEventArgs
        Inherits EventArgs
        Private ReadOnly moDocument As TextDocument
        ''' <summary>
        ''' moTextBox_TextChanged builds a new instance on each change, but each one wraps the same
        ''' document object.
        ''' </summary>
        Public Sub New(ByVal oDocument As TextDocument)
            moDocument = oDocument
        End Sub
        Public ReadOnly Property Document() As TextDocument
            Get
                Return moDocument
            End Get
        End Property
    End Class
End Namespace

''' <summary>One overload of a script function: its parameter types and return type.</summary>
Public Class CMethodSignature
    ''' <summary>
    ''' AddFunction fills this from the method's parameters in order; an empty array means a
    ''' function without parameters.
    ''' </summary>
    Public ReadOnly ParamTypes() As Type
    Public ReadOnly ReturnType As Type
    Public Sub New(ByVal aoParamTypes() As Type, ByVal oReturnType As Type)
        ParamTypes = aoParamTypes
        ReturnType = oReturnType
    End Sub
End Class

''' <summary>
''' One control wraps a plain multiline text box; the language lists are Shared, so every editor
''' sees what any editor loaded.
''' </summary>
Public Class TextEditorControl
    Inherits UserControl

    ''' <summary>A script function or constant of the language, as the editor lists it.</summary>
    Public Class KeywordProperty
        Public sLongName As String
        Public sShortName As String
        ''' <summary>
        ''' AddFunction sets the qualified names equal to the plain long and short names.
        ''' </summary>
        Public sQualifiedLongName As String
        Public sQualifiedShortName As String
        Public sClassName As String
        Public sCategory As String
        Public sParams As String
        Public sDescription As String
        Public sData As String
        ''' <summary>
        ''' These flags are copied from the method's CProperty, and they stay at their defaults when
        ''' the method has none.
        ''' </summary>
        Public enuLongOrShort As CProperty.enuLongsShorts
        Public enuExcludedUserTypes As Enums.ExcludedUserType
        Public enuMemberType As MemberTypes
    End Class

    Public Class CaretInfo
        Private ReadOnly moBox As TextBox
        Friend Sub New(ByVal oBox As TextBox)
            moBox = oBox
        End Sub
        ''' <summary>Zero-based line of the caret; setting it puts the caret at the start of that line.</summary>
        Public Property Line() As Integer
            Get
                ' The caret is taken as the start of the selection, so a selection reports the
                ' line where it begins.
                Return moBox.GetLineFromCharIndex(moBox.SelectionStart)
            End Get
            Set(ByVal value As Integer)
                ' The line is clamped to the existing lines: with 3 lines, 7 becomes 2 and -1
                ' becomes 0; the check below skips the move when no index is found.
                Dim nIndex As Integer = moBox.GetFirstCharIndexFromLine(Math.Max(0, Math.Min(value, moBox.Lines.Length - 1)))
                If nIndex >= 0 Then moBox.Select(nIndex, 0)
            End Set
        End Property
    End Class

    Public Class SelectionInfo
        Private ReadOnly moBox As TextBox
        Friend Sub New(ByVal oBox As TextBox)
            moBox = oBox
        End Sub
        Public ReadOnly Property HasSomethingSelected() As Boolean
            Get
                Return moBox.SelectionLength > 0
            End Get
        End Property
        Public Sub ClearSelection()
            ' Setting the length to zero keeps SelectionStart, so the caret stays where the
            ' selection began.
            moBox.SelectionLength = 0
        End Sub
    End Class

    Public Class TextAreaInfo
        Public ReadOnly Caret As CaretInfo
        Public ReadOnly SelectionManager As SelectionInfo
        Private ReadOnly moBox As TextBox
        Friend Sub New(ByVal oBox As TextBox)
            moBox = oBox
            ' Caret and selection helpers are built once and share the text box, so they always
            ' act on the live control.
            Caret = New CaretInfo(oBox)
            SelectionManager = New SelectionInfo(oBox)
        End Sub
        Public Sub ScrollToCaret()
            moBox.ScrollToCaret()
        End Sub
    End Class

    Public Class EditorProperties
        ''' <summary>
        ''' This is a plain setting that callers read or set; it defaults to column 80.
        ''' </summary>
        Public VerticalRulerRow As Integer = 80
    End Class

    ' The language lists, shared by every editor: filled from the language assemblies the first editor is given.
    Private Shared ReadOnly mcolSignatures As New Dictionary(Of String, List(Of CMethodSignature))(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' This maps a short name to its long name; when two functions claim the same short name, the
    ''' first one loaded wins.
    ''' </summary>
    Private Shared ReadOnly mcolOtherNames As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' This maps a long name to its short name and is filled only where the two names differ,
    ''' ignoring case.
    ''' </summary>
    Private Shared ReadOnly mcolLongToShort As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' This maps a constant's name to its type; the first assembly that defines a name keeps it.
    ''' </summary>
    Private Shared ReadOnly mcolConstants As New Dictionary(Of String, Type)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' This holds the paths already read, and LoadLanguage also locks on it so loads don't
    ''' interleave.
    ''' </summary>
    Private Shared ReadOnly mcolLoaded As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' These are the keyword entries keyed by long name, sorted and case-insensitive;
    ''' GetAttributeList hands out this same object.
    ''' </summary>
    Private Shared mcolAttributes As New SortedList(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' IsValidDotNetKeyWord scans this list linearly, ignoring case.
    ''' </summary>
    Private Shared ReadOnly masDotNetKeywords() As String = {
        "AddHandler", "AddressOf", "Alias", "And", "AndAlso", "As", "Boolean", "ByRef", "Byte", "ByVal", "Call", "Case", "Catch",
        "CBool", "CByte", "CChar", "CDate", "CDbl", "CDec", "Char", "CInt", "Class", "CLng", "CObj", "Const", "Continue", "CSByte",
        "CShort", "CSng", "CStr", "CType", "CUInt", "CULng", "CUShort", "Date", "Decimal", "Declare", "Default", "Delegate", "Dim",
        "DirectCast", "Do", "Double", "Each", "Else", "ElseIf", "End", "EndIf", "Enum", "Erase", "Error", "Event", "Exit", "False",
        "Finally", "For", "Friend", "Function", "Get", "GetType", "GetXMLNamespace", "Global", "GoSub", "GoTo", "Handles", "If",
        "Implements", "Imports", "In", "Inherits", "Integer", "Interface", "Is", "IsNot", "Let", "Lib", "Like", "Long", "Loop", "Me",
        "Mod", "Module", "MustInherit", "MustOverride", "MyBase", "MyClass", "Namespace", "Narrowing", "New", "Next", "Not", "Nothing",
        "NotInheritable", "NotOverridable", "Object", "Of", "On", "Operator", "Option", "Optional", "Or", "OrElse", "Overloads",
        "Overridable", "Overrides", "ParamArray", "Partial", "Private", "Property", "Protected", "Public", "RaiseEvent", "ReadOnly",
        "ReDim", "REM", "RemoveHandler", "Resume", "Return", "SByte", "Select", "Set", "Shadows", "Shared", "Short", "Single", "Static",
        "Step", "Stop", "String", "Structure", "Sub", "SyncLock", "Then", "Throw", "To", "True", "Try", "TryCast", "TypeOf", "UInteger",
        "ULong", "UShort", "Using", "Variant", "Wend", "When", "While", "Widening", "With", "WithEvents", "WriteOnly", "Xor"}

    Private ReadOnly mbAdvanced As Boolean
    ''' <summary>
    ''' WithEvents lets moTextBox_TextChanged handle the box's TextChanged.
    ''' </summary>
    Private WithEvents moTextBox As TextBox
    Private ReadOnly moDocument As Document.TextDocument
    Private ReadOnly moTextArea As TextAreaInfo
    Private ReadOnly moProperties As New EditorProperties
    ''' <summary>
    ''' This is the whole text as it was before the last Undo, giving one level of redo; Nothing
    ''' means there is nothing to redo.
    ''' </summary>
    Private msRedoText As String
    ''' <summary>
    ''' An empty name marks text that was never loaded or saved.
    ''' </summary>
    Private msFileName As String = ""

    Public IsIconBarVisible As Boolean = True
    Public ShowVRuler As Boolean
    Public ShowHRuler As Boolean
    Public ShowLineNumbers As Boolean = True

    ''' <summary>Raised on every change of the text.</summary>
    Public Event Changed As EventHandler
    ''' <summary>Raised on every change of the text, with the document.</summary>
    Public Event DocumentChanged(ByVal sender As Object, ByVal e As Document.DocumentEventArgs)

    Public Sub New(ByVal bAdvanced As Boolean, ByVal sAppPath As String, ByVal asLanguageDlls() As String)
        ' This overload passes False for both intellisense and highlight.
        Me.New(bAdvanced, sAppPath, asLanguageDlls, False, False)
    End Sub

    ''' <param name="asLanguageDlls">The language assemblies, as paths under sAppPath.</param>
    Public Sub New(ByVal bAdvanced As Boolean, ByVal sAppPath As String, ByVal asLanguageDlls() As String, ByVal bIntellisense As Boolean, ByVal bHighlight As Boolean)
        mbAdvanced = bAdvanced
        ' Word wrap is off, so each script line stays one text-box line, which the line-based
        ' editing commands rely on.
        moTextBox = New TextBox With {.Multiline = True, .AcceptsTab = True, .AcceptsReturn = True, .WordWrap = False,
                                      .ScrollBars = ScrollBars.Both, .Dock = DockStyle.Fill, .Font = New Font(FontFamily.GenericMonospace, 9.0F)}
        Controls.Add(moTextBox)
        ' The text box must exist before these wrappers, because they keep a reference to it.
        moDocument = New Document.TextDocument(Me)
        moTextArea = New TextAreaInfo(moTextBox)
        ' With no list given, nothing is loaded, but the shared lists still hold whatever earlier
        ' editors loaded.
        If asLanguageDlls IsNot Nothing Then
            For Each sDll As String In asLanguageDlls
                LoadLanguage(CombinePath(sAppPath, sDll))
            Next
        End If
    End Sub

    Private Shared Function CombinePath(ByVal sAppPath As String, ByVal sDll As String) As String
        If sAppPath Is Nothing Then sAppPath = ""
        ' For example, "C:\App\" and "\Lang.dll" become "C:\App/Lang.dll", and then every
        ' backslash is turned into the platform separator.
        Return (sAppPath.TrimEnd("\"c, "/"c) & "/" & sDll.TrimStart("\"c, "/"c)).Replace("\"c, Path.DirectorySeparatorChar)
    End Function

    ''' <summary>Reads the script functions and constants of a language assembly once; a missing file adds nothing.</summary>
    Private Shared Sub LoadLanguage(ByVal sPath As String)
        SyncLock mcolLoaded
            ' A missing file is not recorded, so a later call can load it once it exists.
            If mcolLoaded.Contains(sPath) OrElse Not File.Exists(sPath) Then Return
            ' The path is recorded before loading, so a load that throws is not tried again for
            ' the same path.
            mcolLoaded.Add(sPath)
            Dim oAssembly As Assembly = Assembly.LoadFrom(sPath)
            For Each oType As Type In oAssembly.GetExportedTypes()
                ' Only public Shared methods declared on the exported type itself are considered;
                ' inherited ones are skipped.
                For Each oMethod As MethodInfo In oType.GetMethods(BindingFlags.Public Or BindingFlags.Static Or BindingFlags.DeclaredOnly)
                    Dim oVisible As COTLanguageFunctions = CType(Attribute.GetCustomAttribute(oMethod, GetType(COTLanguageFunctions)), COTLanguageFunctions)
                    If oVisible Is Nothing Then Continue For
                    ' The CProperty can be Nothing, and AddFunction then falls back to the
                    ' method's own name and empty texts.
                    AddFunction(oMethod, oType, CType(Attribute.GetCustomAttribute(oMethod, GetType(CProperty)), CProperty))
                Next
                For Each oField As FieldInfo In oType.GetFields(BindingFlags.Public Or BindingFlags.Static)
                    ' Only Const fields count, and a name already known from an earlier assembly
                    ' is kept.
                    If oField.IsLiteral AndAlso Not mcolConstants.ContainsKey(oField.Name) Then mcolConstants.Add(oField.Name, oField.FieldType)
                Next
            Next
        End SyncLock
    End Sub

    Private Shared Sub AddFunction(ByVal oMethod As MethodInfo, ByVal oType As Type, ByVal oProperty As CProperty)
        Dim sLong As String = oMethod.Name
        Dim aoParams() As ParameterInfo = oMethod.GetParameters()
        ' For a method with no parameters this declares aoTypes(-1), which is an empty array.
        Dim aoTypes(aoParams.Length - 1) As Type
        For nIndex As Integer = 0 To aoParams.Length - 1
            aoTypes(nIndex) = aoParams(nIndex).ParameterType
        Next
        Dim oSignature As New CMethodSignature(aoTypes, oMethod.ReturnType)
        ' Each overload adds one more signature under the same name, so Average(Integer) and
        ' Average(Double) give two entries.
        AddSignature(sLong, oSignature)

        Dim sShort As String = sLong
        ' An empty short name leaves the long name as the short one.
        If oProperty IsNot Nothing AndAlso oProperty.sShortName.Length > 0 Then
            sShort = oProperty.sShortName
            ' A short name stands for the long one: AVG(10) is Average(10).
            If StrComp(sShort, sLong, CompareMethod.Text) <> 0 Then
                ' The short name gets the same signature object, so GetSignatures answers for
                ' either name.
                AddSignature(sShort, oSignature)
                If Not mcolOtherNames.ContainsKey(sShort) Then mcolOtherNames.Add(sShort, sLong)
                If Not mcolLongToShort.ContainsKey(sLong) Then mcolLongToShort.Add(sLong, sShort)
            End If
        End If

        ' Only the first overload seen fills the keyword entry; later overloads add signatures but
        ' keep its texts.
        If Not mcolAttributes.ContainsKey(sLong) Then
            Dim oKeyword As New KeywordProperty With {.sLongName = sLong, .sShortName = sShort, .sQualifiedLongName = sLong,
                .sQualifiedShortName = sShort, .sClassName = "", .sCategory = "", .sParams = "", .sDescription = "", .sData = "",
                .enuLongOrShort = CProperty.enuLongsShorts.NONE, .enuMemberType = oMethod.MemberType}
            ' Without a CProperty the entry keeps the empty texts and NONE set above.
            If oProperty IsNot Nothing Then
                oKeyword.sClassName = oProperty.sClassName
                oKeyword.sCategory = oProperty.sCategory
                oKeyword.sParams = oProperty.sParams
                oKeyword.sDescription = oProperty.sDescription
                oKeyword.sData = oProperty.sData
                oKeyword.enuLongOrShort = oProperty.enuLongOrShort
                oKeyword.enuExcludedUserTypes = oProperty.enuExcludedUserTypes
            End If
            mcolAttributes.Add(sLong, oKeyword)
        End If
    End Sub

    Private Shared Sub AddSignature(ByVal sName As String, ByVal oSignature As CMethodSignature)
        Dim colList As List(Of CMethodSignature) = Nothing
        ' A name's list is created when it is first seen, and later overloads are appended to it.
        If Not mcolSignatures.TryGetValue(sName, colList) Then
            colList = New List(Of CMethodSignature)
            mcolSignatures.Add(sName, colList)
        End If
        colList.Add(oSignature)
    End Sub

#Region "Language lists"
    ''' <summary>The script functions, by long name; each value is a KeywordProperty.</summary>
    Public Shared Function GetAttributeList() As SortedList
        ' This returns the live shared list rather than a copy, so later loads show up in it.
        Return mcolAttributes
    End Function

    ''' <summary>The overloads of a script function (long or short name); False when there is none.</summary>
    Public Shared Function GetSignatures(ByVal sName As String, ByRef aoSignatures() As CMethodSignature) As Boolean
        Dim colList As List(Of CMethodSignature) = Nothing
        ' A Nothing or unknown name gives an empty array, never Nothing, so callers can loop
        ' without a check.
        If sName Is Nothing OrElse Not mcolSignatures.TryGetValue(sName, colList) Then
            aoSignatures = New CMethodSignature() {}
            Return False
        End If
        ' Callers get a copy, so changing the array does not touch the shared list.
        aoSignatures = colList.ToArray()
        Return True
    End Function

    ''' <summary>The other name of a script function: with bLong the long name of a short one, else the short name of a long one. Other names come back unchanged.</summary>
    Public Shared Function GetOtherName(ByVal sName As String, ByVal bLong As Boolean) As String
        ' sName must not be Nothing, because a dictionary lookup throws on a null key. If Average
        ' has short name AVG, ("AVG", True) gives "Average", ("Average", False) gives "AVG" and
        ' ("AVG", False) gives "AVG".
        Dim sOther As String = Nothing
        If bLong Then
            If mcolOtherNames.TryGetValue(sName, sOther) Then Return sOther
        ElseIf mcolLongToShort.TryGetValue(sName, sOther) Then
            Return sOther
        End If
        Return sName
    End Function

    ''' <summary>True for a script function's long or short name.</summary>
    Public Shared Function IsValidKeyWord(ByVal sName As String) As Boolean
        ' Short names are keys here too, so both AVG and Average count.
        Return sName IsNot Nothing AndAlso mcolSignatures.ContainsKey(sName)
    End Function

    ''' <summary>True for a Visual Basic keyword.</summary>
    Public Shared Function IsValidDotNetKeyWord(ByVal sName As String) As Boolean
        If sName Is Nothing Then Return False
        For Each sKeyword As String In masDotNetKeywords
            If StrComp(sKeyword, sName, CompareMethod.Text) = 0 Then Return True
        Next
        Return False
    End Function

    ''' <summary>True for a constant: True/False, Visual Basic's vb constants or a language constant; oType is its type.</summary>
    Public Shared Function IsValidConstant(ByVal sName As String, ByRef oType As Type) As Boolean
        If sName Is Nothing Then Return False
        ' True and False are checked first, ignoring case, as Boolean.
        If StrComp(sName, "True", CompareMethod.Text) = 0 OrElse StrComp(sName, "False", CompareMethod.Text) = 0 Then
            oType = GetType(Boolean)
            Return True
        End If
        ' Language constants are checked before Visual Basic's own, so an assembly constant hides
        ' a vb constant of the same name.
        If mcolConstants.TryGetValue(sName, oType) Then Return True
        ' Fields of Visual Basic's Constants module, such as vbCrLf, are matched ignoring case.
        Dim oField As FieldInfo = GetType(Constants).GetField(sName, BindingFlags.Public Or BindingFlags.Static Or BindingFlags.IgnoreCase)
        If oField IsNot Nothing Then
            oType = oField.FieldType
            Return True
        End If
        ' A failed TryGetValue above has already set oType to Nothing.
        Return False
    End Function
#End Region

#Region "Editing"
    ''' <summary>
    ''' This gives the document and undo wrappers the box itself.
    ''' </summary>
    Friend ReadOnly Property TextBox() As TextBox
        Get
            Return moTextBox
        End Get
    End Property

    Friend ReadOnly Property CanRedo() As Boolean
        Get
            Return msRedoText IsNot Nothing
        End Get
    End Property

    Public Overrides Property Text() As String
        Get
            ' The base constructor reads the text before the text box exists.
            If moTextBox Is Nothing Then Return MyBase.Text
            Return moTextBox.Text
        End Get
        Set(ByVal value As String)
            ' Before the text box exists, the text goes to the base control, so assignment during
            ' construction does not fail.
            If moTextBox Is Nothing Then
                MyBase.Text = value
            Else
                moTextBox.Text = value
            End If
        End Set
    End Property

    Public ReadOnly Property Document() As Document.TextDocument
        Get
            Return moDocument
        End Get
    End Property

    Public ReadOnly Property ActiveTextAreaControl() As TextAreaInfo
        Get
            Return moTextArea
        End Get
    End Property

    Public ReadOnly Property TextEditorProperties() As EditorProperties
        Get
            Return moProperties
        End Get
    End Property

    Public ReadOnly Property FileName() As String
        Get
            Return msFileName
        End Get
    End Property

    ''' <summary>
    ''' Every change raises Changed before DocumentChanged, including changes made in code by
    ''' LoadFile, Redo and the line commands.
    ''' </summary>
    Private Sub moTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles moTextBox.TextChanged
        RaiseEvent Changed(Me, EventArgs.Empty)
        RaiseEvent DocumentChanged(Me, New Document.DocumentEventArgs(moDocument))
    End Sub

    ''' <summary>Code completion needs no set-up here: the lists above serve it.</summary>
    Public Sub Intellisense()
    End Sub

    Public Sub NewFile()
        ' The name is cleared first; Clear then raises the change events.
        msFileName = ""
        moTextBox.Clear()
    End Sub

    ''' <summary>Shows a file's text and returns it. nCodePage 0 reads UTF-8; bDetectEncoding lets a byte order mark decide.</summary>
    Public Function LoadFile(ByVal sFileName As String, Optional ByVal nCodePage As Integer = 0, Optional ByVal bDetectEncoding As Boolean = True) As String
        ' Code page 0 means UTF-8; any other number must be a code page that Encoding.GetEncoding
        ' knows, otherwise the call throws.
        Dim oEncoding As System.Text.Encoding = If(nCodePage = 0, System.Text.Encoding.UTF8, System.Text.Encoding.GetEncoding(nCodePage))
        ' With detection on, a byte order mark in the file overrides the chosen encoding.
        Using oReader As New StreamReader(sFileName, oEncoding, bDetectEncoding)
            moTextBox.Text = oReader.ReadToEnd()
        End Using
        ' The name is stored only after the read succeeds, so a failed load keeps the earlier
        ' name.
        msFileName = sFileName
        Return moTextBox.Text
    End Function

    Public Sub SaveFile(ByVal sFileName As String)
        ' WriteAllText without an encoding writes UTF-8 with no byte order mark, whatever encoding
        ' the file was loaded with.
        File.WriteAllText(sFileName, moTextBox.Text)
        msFileName = sFileName
    End Sub

    Public Function GetCurrentText() As String
        Return moTextBox.Text
    End Function

    ''' <summary>Puts text in place of the selection, at the caret.</summary>
    Public Sub InsertText(ByVal sText As String)
        moTextBox.SelectedText = sText
    End Sub

    Public Sub CopyText()
        ' With nothing selected, the clipboard is left as it was.
        If moTextBox.SelectionLength > 0 Then moTextBox.Copy()
    End Sub

    Public Sub CutText()
        If moTextBox.SelectionLength > 0 Then moTextBox.Cut()
    End Sub

    Public Sub PasteText()
        moTextBox.Paste()
    End Sub

    Public Sub Delete()
        ' With an empty selection, this changes nothing.
        moTextBox.SelectedText = ""
    End Sub

    Public Sub SelectAll()
        moTextBox.SelectAll()
    End Sub

    Public Sub Undo()
        ' The text is saved before undoing, and Redo later restores it in full.
        If moTextBox.CanUndo Then
            msRedoText = moTextBox.Text
            moTextBox.Undo()
        End If
    End Sub

    Public Sub Redo()
        If msRedoText IsNot Nothing Then
            ' The whole text is replaced, not just the part the undo changed.
            moTextBox.Text = msRedoText
            msRedoText = Nothing
        End If
    End Sub

    ''' <summary>Puts a comment mark before each selected line (the caret's line when nothing is selected).</summary>
    Public Sub AddCommentBlock()
        ' Visual Basic's single quote is the comment mark.
        ChangeSelectedLines(Function(s) "'" & s)
    End Sub

    ''' <summary>Takes one leading comment mark off each selected line.</summary>
    Public Sub RemoveCommentBlock()
        ChangeSelectedLines(Function(s)
                                ' nStart counts leading white space, so "  'x" loses the quote at
                                ' index 2 and becomes "  x".
                                Dim nStart As Integer = s.Length - s.TrimStart().Length
                                If s.TrimStart().StartsWith("'") Then Return s.Remove(nStart, 1)
                                Return s
                            End Function)
    End Sub

    Public Sub IncreaseLineIndent()
        ' Four spaces make one indent step, matching DecreaseLineIndent.
        ChangeSelectedLines(Function(s) "    " & s)
    End Sub

    Public Sub DecreaseLineIndent()
        ChangeSelectedLines(Function(s)
                                Dim nSpaces As Integer = 0
                                ' Up to four leading spaces are removed, so six spaces become two;
                                ' a line starting with a tab loses that tab instead.
                                While nSpaces < 4 AndAlso nSpaces < s.Length AndAlso s(nSpaces) = " "c
                                    nSpaces += 1
                                End While
                                If nSpaces = 0 AndAlso s.StartsWith(vbTab) Then nSpaces = 1
                                Return s.Substring(nSpaces)
                            End Function)
    End Sub

    ''' <summary>
    ''' Used by the comment and indent commands: the function is applied to each line the selection
    ''' touches, and the text is then written back in one assignment.
    ''' </summary>
    Private Sub ChangeSelectedLines(ByVal delChange As Func(Of String, String))
        Dim asLines() As String = moTextBox.Lines
        If asLines.Length = 0 Then Return
        Dim nFirst As Integer = moTextBox.GetLineFromCharIndex(moTextBox.SelectionStart)
        ' The last selected character decides the last line: selecting "ab" plus its line break
        ' ends on that break, so the next line is left alone.
        Dim nLast As Integer = moTextBox.GetLineFromCharIndex(moTextBox.SelectionStart + Math.Max(moTextBox.SelectionLength - 1, 0))
        ' The upper bound is clamped to the last line of the array.
        For nLine As Integer = nFirst To Math.Min(nLast, asLines.Length - 1)
            asLines(nLine) = delChange(asLines(nLine))
        Next
        ' Writing Lines replaces the whole text at once and raises the change events.
        moTextBox.Lines = asLines
    End Sub

    ''' <summary>Makes the functions of a compiled SDK wrapper assembly known to the editor.</summary>
    Public Sub AddSDKWrapperIntoCollection(ByVal sDllPath As String)
        ' The path is used as given, not joined to the app path; a path already loaded is ignored,
        ' and new functions reach every editor's shared lists.
        LoadLanguage(sDllPath)
    End Sub
#End Region
End Class
