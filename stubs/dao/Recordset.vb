' Stands in for DAO (the Jet/Access COM data objects): Recordset and Field. A recordset reads its rows when opened; rows
' of a single-table query (not an aggregate's) carry their SQLite rowid, so Edit, AddNew, Update and Delete write back to the table.

''' <summary>A column: of a table definition or index, or of a recordset, whose current record's value Value reads.</summary>
Public Class Field
    Friend moRS As Recordset
    Friend mnOrdinal As Integer
    Private moValue As Object
    Public Property Name As String
    Public Property Type As DataTypeEnum = DataTypeEnum.dbText
    Public Property Size As Integer
    Public Property Required As Boolean
    Public Property AllowZeroLength As Boolean
    Public Property DefaultValue As Object
    Public ReadOnly Property Properties As New DaoCollection(Of [Property])(Function(o) o.Name)

    Public Property Value() As Object
        Get
            If moRS IsNot Nothing Then Return moRS.GetValue(mnOrdinal)
            Return moValue
        End Get
        Set(ByVal Value As Object)
            If moRS IsNot Nothing Then moRS.SetValue(mnOrdinal, Value) Else moValue = Value
        End Set
    End Property

    ''' <summary>
    ''' The DDL argument is ignored here, unlike in DAO, where it marks the new property as a DDL
    ''' property that only a user with design permission can change or delete.
    ''' </summary>
    Public Function CreateProperty(Optional ByVal Name As Object = Nothing, Optional ByVal Type As Object = Nothing, Optional ByVal Value As Object = Nothing, Optional ByVal DDL As Object = Nothing) As [Property]
        Return New [Property] With {.Name = CStr(Name), .Type = CInt(Type), .Value = Value}
    End Function

    Friend Function ColumnDef(ByVal bNotNull As Boolean) As String
        Return "[" & Name & "] " & Database.TypeName(Type, Size) & CStr(IIf(Required AndAlso bNotNull, " NOT NULL", "")) & DefaultLiteral()
    End Function

    ''' <summary>The DEFAULT clause for DefaultValue: numbers and True/False as numbers, dates as stored text, else a string.</summary>
    Friend Function DefaultLiteral() As String
        If DefaultValue Is Nothing OrElse IsDBNull(DefaultValue) OrElse CStr(DefaultValue).Length = 0 Then Return ""
        Dim sValue As String = CStr(DefaultValue).Trim(""""c)
        If TypeOf DefaultValue Is Boolean OrElse (Type = DataTypeEnum.dbBoolean AndAlso Not IsNumeric(sValue)) Then
            sValue = CStr(IIf(String.Compare(sValue, "True", True) = 0 OrElse String.Compare(sValue, "Yes", True) = 0, "-1", "0"))
        ElseIf Type = DataTypeEnum.dbDate AndAlso Not IsNumeric(sValue) Then
            sValue = "'" & Database.FormatDate(Date.Parse(sValue.Trim("#"c), CultureInfo.GetCultureInfo("en-US"))) & "'"
        ElseIf Not IsNumeric(sValue) OrElse Type = DataTypeEnum.dbText OrElse Type = DataTypeEnum.dbMemo Then
            sValue = "'" & sValue.Replace("'", "''") & "'"
        End If
        Return " DEFAULT " & sValue
    End Function
End Class

Public Class Recordset
    Private ReadOnly moDB As Database
    Private ReadOnly msSQL As String
    Private ReadOnly maoParams As IList(Of Object)
    Private ReadOnly meType As RecordsetTypeEnum
    Private ReadOnly mbReadOnly As Boolean
    Private msTable As String
    Private msList As String
    Private moFields As Fields
    Private moRows As New List(Of Object())
    Private mnPos, mnVisited, mnLoadedAt As Integer
    Private moBuffer As Object()
    Private mabChanged As Boolean()
    Private mbAdding, mbDeleted, mbNoMatch As Boolean
    Private msIndex As String
    Private manIndex As Integer()

    ''' <summary>sSQL is SQLite's already, with @pN for the values in aoParams.</summary>
    Friend Sub New(ByVal oDB As Database, ByVal sSQL As String, ByVal aoParams As IList(Of Object), ByVal eType As RecordsetTypeEnum, ByVal oOptions As Object)
        moDB = oDB
        msSQL = sSQL
        maoParams = aoParams
        meType = eType
        mbReadOnly = eType = RecordsetTypeEnum.dbOpenSnapshot OrElse eType = RecordsetTypeEnum.dbOpenForwardOnly OrElse
                     (IsNumeric(oOptions) AndAlso (CInt(oOptions) And RecordsetOptionEnum.dbReadOnly) <> 0)
        Dim oSingle As Match = Regex.Match(sSQL, "^\s*SELECT\s+(?!.*\b(JOIN|GROUP\s+BY|UNION|DISTINCT)\b)(.*?)\s+FROM\s+(\[[^\]]+\]|\w+)\s*((WHERE|ORDER\s+BY|LIMIT)\b.*)?$",
                                           RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        If oSingle.Success AndAlso Not Regex.IsMatch(oSingle.Groups(2).Value, "\b(COUNT|SUM|AVG|MIN|MAX)\s*\(", RegexOptions.IgnoreCase) AndAlso Not moDB.Exists(oSingle.Groups(3).Value.Trim("["c, "]"c), True) Then
            msTable = oSingle.Groups(3).Value.Trim("["c, "]"c)
            msList = oSingle.Groups(2).Value
        End If
        Load()
    End Sub

    Private Sub Load()
        Dim sSQL As String = msSQL
        If msTable IsNot Nothing Then sSQL = Regex.Replace(sSQL, "^\s*SELECT\s+", "SELECT rowid AS [__rowid__], ", RegexOptions.IgnoreCase)
        moRows = New List(Of Object())
        Try
            Using oCmd As SqliteCommand = moDB.Command(sSQL, maoParams), oRd As SqliteDataReader = oCmd.ExecuteReader()
                Dim nFirst As Integer = CInt(IIf(msTable Is Nothing, 0, 1))
                If moFields Is Nothing Then
                    moFields = New Fields(Nothing)
                    For n As Integer = nFirst To oRd.FieldCount - 1
                        Dim oSize As Match = Regex.Match(oRd.GetDataTypeName(n), "\((\d+)")
                        moFields.moItems.Add(New Field With {.moRS = Me, .mnOrdinal = n - nFirst, .Name = oRd.GetName(n), .Type = Database.FieldType(oRd.GetDataTypeName(n)),
                                                             .Size = CInt(IIf(oSize.Success, oSize.Groups(1).Value, IIf(Database.FieldType(oRd.GetDataTypeName(n)) = DataTypeEnum.dbText, 255, 0)))})
                    Next
                End If
                Do While oRd.Read()
                    moRows.Add(ReadRow(oRd, nFirst))
                Loop
            End Using
        Catch ex As SqliteException
            Throw Database.DaoError(3000, ex.Message)
        End Try
        mnLoadedAt = moDB.mnChanges
        If manIndex IsNot Nothing Then moRows = moRows.OrderBy(Function(r) r, New RowComparer(manIndex)).ToList()
        mnPos = 0
        mnVisited = Math.Min(1, moRows.Count)
        mbDeleted = False
    End Sub

    ''' <summary>The values in field order, then the rowid when the rows belong to a table.</summary>
    Private Function ReadRow(ByVal oRd As SqliteDataReader, ByVal nFirst As Integer) As Object()
        Dim aoRow(moFields.Count) As Object
        For n As Integer = 0 To moFields.Count - 1
            Dim oValue As Object
            Try
                oValue = oRd.GetValue(n + nFirst)
            Catch ex As Exception
                oValue = DBNull.Value
            End Try
            aoRow(n) = Database.FromStore(oValue, moFields.moItems(n).Type)
        Next
        If nFirst = 1 Then aoRow(moFields.Count) = oRd.GetInt64(0)
        Return aoRow
    End Function

    Public ReadOnly Property Fields() As Fields
        Get
            Return moFields
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal Index As Object) As Field
        Get
            Return moFields(Index)
        End Get
    End Property

    Public ReadOnly Property EOF() As Boolean
        Get
            Return mnPos >= moRows.Count
        End Get
    End Property

    Public ReadOnly Property BOF() As Boolean
        Get
            Return mnPos < 0 OrElse moRows.Count = 0
        End Get
    End Property

    Public ReadOnly Property NoMatch() As Boolean
        Get
            Return mbNoMatch
        End Get
    End Property

    ''' <summary>As in DAO: a table's full count; for a query, the records reached so far (MoveLast reaches all).</summary>
    Public ReadOnly Property RecordCount() As Integer
        Get
            If meType = RecordsetTypeEnum.dbOpenTable Then Return moRows.Count
            Return mnVisited
        End Get
    End Property

#Region "Moving"
    Private Sub MoveTo(ByVal nPos As Integer)
        If moRows.Count = 0 Then Throw Database.DaoError(3021, "No current record.")
        mnPos = nPos
        mbDeleted = False
        mnVisited = Math.Max(mnVisited, Math.Min(mnPos + 1, moRows.Count))
    End Sub

    Public Sub MoveFirst()
        MoveTo(0)
    End Sub

    ''' <summary>
    ''' Options is ignored, unlike in DAO, which accepts dbRunAsync here to run the move
    ''' asynchronously. This stub always moves at once to the last of the rows it already read when
    ''' it opened.
    ''' </summary>
    Public Sub MoveLast(Optional ByVal Options As Integer = 0)
        MoveTo(moRows.Count - 1)
    End Sub

    Public Sub MoveNext()
        If mbDeleted Then
            mbDeleted = False ' the next record has taken the deleted one's place
        ElseIf EOF Then
            Throw Database.DaoError(3021, "No current record.")
        Else
            MoveTo(mnPos + 1)
        End If
    End Sub

    Public Sub MovePrevious()
        If BOF Then Throw Database.DaoError(3021, "No current record.")
        MoveTo(mnPos - 1)
    End Sub

    ''' <summary>
    ''' NewQueryDef is ignored. DAO reruns the recordset with that query definition's SQL and
    ''' parameters, but this stub always reloads its own SQL with the same parameter values.
    ''' </summary>
    Public Sub Requery(Optional ByVal NewQueryDef As Object = Nothing)
        Load()
    End Sub

    ''' <summary>
    ''' Close only empties the rows, so afterwards the recordset reads as empty (EOF and BOF both
    ''' True) and Requery can refill it. DAO instead makes any later use of a closed recordset raise
    ''' an error.
    ''' </summary>
    Public Sub Close()
        moRows = New List(Of Object())
    End Sub
#End Region

#Region "Values and writing back"
    Private Function CurrentRow() As Object()
        If mbDeleted Then Throw Database.DaoError(3167, "Record is deleted.")
        If EOF OrElse BOF Then Throw Database.DaoError(3021, "No current record.")
        Return moRows(mnPos)
    End Function

    Friend Function GetValue(ByVal nOrdinal As Integer) As Object
        If moBuffer IsNot Nothing Then Return moBuffer(nOrdinal)
        Return CurrentRow()(nOrdinal)
    End Function

    Friend Sub SetValue(ByVal nOrdinal As Integer, ByVal oValue As Object)
        If moBuffer Is Nothing Then Throw Database.DaoError(3020, "Update or CancelUpdate without AddNew or Edit.")
        moBuffer(nOrdinal) = IIf(oValue Is Nothing, DBNull.Value, oValue)
        mabChanged(nOrdinal) = True
    End Sub

    Private Sub StartEdit(ByVal aoValues As Object(), ByVal bAdding As Boolean)
        If msTable Is Nothing OrElse mbReadOnly Then Throw Database.DaoError(3027, "Cannot update. Database or object is read-only.")
        moBuffer = CType(aoValues.Clone(), Object())
        ReDim mabChanged(moFields.Count - 1)
        mbAdding = bAdding
    End Sub

    Public Sub AddNew()
        Dim aoEmpty(moFields.Count) As Object
        For n As Integer = 0 To moFields.Count - 1
            aoEmpty(n) = DBNull.Value
        Next
        StartEdit(aoEmpty, True)
    End Sub

    Public Sub Edit()
        StartEdit(CurrentRow(), False)
    End Sub

    ''' <summary>
    ''' UpdateType is ignored here, as is Update's UpdateType and Force. This stub keeps a single
    ''' regular edit buffer and has no batch updates.
    ''' </summary>
    Public Sub CancelUpdate(Optional ByVal UpdateType As Integer = UpdateTypeEnum.dbUpdateRegular)
        moBuffer = Nothing
    End Sub

    ''' <summary>Writes the changed fields: a new row is inserted and joins the end of the rows, the current record stays.</summary>
    Public Sub Update(Optional ByVal UpdateType As Integer = UpdateTypeEnum.dbUpdateRegular, Optional ByVal Force As Boolean = False)
        If moBuffer Is Nothing Then Throw Database.DaoError(3020, "Update or CancelUpdate without AddNew or Edit.")
        Dim asColumns As New List(Of String)
        Dim aoValues As New List(Of Object)
        For n As Integer = 0 To moFields.Count - 1
            If mabChanged(n) Then
                asColumns.Add("[" & moFields.moItems(n).Name & "]" & CStr(IIf(mbAdding, "", " = @p" & aoValues.Count)))
                aoValues.Add(moBuffer(n))
            End If
        Next
        Dim nRowId As Long
        If mbAdding Then
            Dim asParams As IEnumerable(Of String) = Enumerable.Range(0, aoValues.Count).Select(Function(n) "@p" & n)
            moDB.Run("INSERT INTO [" & msTable & "] " & CStr(IIf(aoValues.Count = 0, "DEFAULT VALUES", "(" & String.Join(", ", asColumns) & ") VALUES (" & String.Join(", ", asParams) & ")")), aoValues)
            Using oCmd As SqliteCommand = moDB.Command("SELECT last_insert_rowid()", Nothing)
                nRowId = CLng(oCmd.ExecuteScalar())
            End Using
        Else
            nRowId = CLng(moRows(mnPos)(moFields.Count))
            If aoValues.Count > 0 Then moDB.Run("UPDATE [" & msTable & "] SET " & String.Join(", ", asColumns) & " WHERE rowid = " & nRowId, aoValues)
        End If
        moBuffer = Nothing
        Dim aoRow As Object() = Nothing
        Using oCmd As SqliteCommand = moDB.Command("SELECT rowid, " & msList & " FROM [" & msTable & "] WHERE rowid = " & nRowId, Nothing), oRd As SqliteDataReader = oCmd.ExecuteReader()
            If oRd.Read() Then aoRow = ReadRow(oRd, 1)
        End Using
        If mbAdding Then moRows.Add(aoRow) Else moRows(mnPos) = aoRow
    End Sub

    ''' <summary>Deletes the current record; it stays current (and unreadable) until the next move.</summary>
    Public Sub Delete()
        If msTable Is Nothing OrElse mbReadOnly Then Throw Database.DaoError(3027, "Cannot update. Database or object is read-only.")
        moDB.Run("DELETE FROM [" & msTable & "] WHERE rowid = " & CLng(CurrentRow()(moFields.Count)), Nothing)
        moRows.RemoveAt(mnPos)
        mbDeleted = True
    End Sub
#End Region

#Region "Finding"
    ''' <summary>The first record from the top that meets Jet criteria (a WHERE clause without WHERE).</summary>
    Public Sub FindFirst(ByVal Criteria As String)
        Find(Criteria, 0)
    End Sub

    Public Sub FindNext(ByVal Criteria As String)
        Find(Criteria, mnPos + 1)
    End Sub

    ''' <summary>
    ''' DAO refuses FindFirst and FindNext on a table-type recordset and expects Seek there instead.
    ''' This stub lets them run on any type: it looks the criteria up through the table's rowids
    ''' when the rows belong to one table, and otherwise tests each row on its own.
    ''' </summary>
    Private Sub Find(ByVal sCriteria As String, ByVal nFrom As Integer)
        Dim sWhere As String = Database.Translate(sCriteria, Nothing)
        Dim oMatches As New HashSet(Of Long)
        Dim sTest As String = Nothing
        If msTable IsNot Nothing Then
            Using oCmd As SqliteCommand = moDB.Command("SELECT rowid FROM [" & msTable & "] WHERE " & sWhere, Nothing), oRd As SqliteDataReader = oCmd.ExecuteReader()
                Do While oRd.Read()
                    oMatches.Add(oRd.GetInt64(0))
                Loop
            End Using
        Else
            ' Rows of other queries are tested one by one, their values standing in for the columns.
            sTest = "SELECT 1 FROM (SELECT " & String.Join(", ", moFields.moItems.Select(Function(f) "@p" & f.mnOrdinal &
                    CStr(IIf(f.Type = DataTypeEnum.dbText OrElse f.Type = DataTypeEnum.dbMemo, " COLLATE NOCASE", "")) & " AS [" & f.Name & "]")) & ") WHERE " & sWhere
        End If
        mbNoMatch = True
        For n As Integer = Math.Max(nFrom, 0) To moRows.Count - 1
            Dim bMatch As Boolean
            If sTest Is Nothing Then
                bMatch = oMatches.Contains(CLng(moRows(n)(moFields.Count)))
            Else
                Using oCmd As SqliteCommand = moDB.Command(sTest, moRows(n).Take(moFields.Count).ToList())
                    bMatch = oCmd.ExecuteScalar() IsNot Nothing
                End Using
            End If
            If bMatch Then
                MoveTo(n)
                mbNoMatch = False
                Exit For
            End If
        Next
    End Sub

    ''' <summary>The index the records of a table-type recordset are ordered by and Seek searches.</summary>
    Public Property Index() As String
        Get
            Return msIndex
        End Get
        Set(ByVal Value As String)
            If meType <> RecordsetTypeEnum.dbOpenTable Then Throw Database.DaoError(3251, "Operation is not supported for this type of object.")
            Dim oIndex As Global.dao.Index = moDB.IndexList(msTable).Find(Function(o) String.Compare(o.Name, Value, True) = 0)
            If oIndex Is Nothing Then Throw Database.DaoError(3800, "'" & Value & "' is not an index in this table.")
            manIndex = oIndex.Fields.moItems.Select(Function(f) moFields(f.Name).mnOrdinal).ToArray()
            msIndex = Value
            Load()
        End Set
    End Property

    ''' <summary>
    ''' Finds by the current index: "=", "&gt;=" and "&gt;" give the first record from the top that fits the keys,
    ''' "&lt;=" and "&lt;" the last. Keys may cover the first index fields only. Sees changes made since the open.
    ''' </summary>
    Public Sub Seek(ByVal Comparison As String, ByVal ParamArray Keys() As Object)
        If manIndex Is Nothing Then Throw Database.DaoError(3019, "Operation invalid without a current index.")
        If mnLoadedAt <> moDB.mnChanges Then Load()
        Dim aoKeys As Object() = Keys.Where(Function(k) Not TypeOf k Is Reflection.Missing).ToArray()
        Dim oCompare As New RowComparer(manIndex.Take(aoKeys.Length).ToArray())
        Dim aoKeyRow(moFields.Count) As Object
        For n As Integer = 0 To aoKeys.Length - 1
            aoKeyRow(manIndex(n)) = aoKeys(n)
        Next
        Dim nFound As Integer = -1
        For n As Integer = 0 To moRows.Count - 1
            Dim nCompare As Integer = oCompare.Compare(moRows(n), aoKeyRow)
            Dim bFits As Boolean
            Select Case Comparison.Trim()
                Case "=" : bFits = nCompare = 0
                Case ">=" : bFits = nCompare >= 0
                Case ">" : bFits = nCompare > 0
                Case "<=" : bFits = nCompare <= 0
                Case "<" : bFits = nCompare < 0
                Case Else : Throw Database.DaoError(3001, "Invalid argument.")
            End Select
            If bFits Then
                nFound = n
                If Comparison.Trim().StartsWith("<") = False Then Exit For
            End If
        Next
        mbNoMatch = nFound < 0
        If Not mbNoMatch Then MoveTo(nFound)
    End Sub
#End Region

    ''' <summary>Orders rows by some of their values as Jet compares them: Null first, text without case.</summary>
    Private Class RowComparer
        Implements IComparer(Of Object())
        Private ReadOnly manColumns As Integer()

        Public Sub New(ByVal anColumns As Integer())
            manColumns = anColumns
        End Sub

        Public Function Compare(ByVal x As Object(), ByVal y As Object()) As Integer Implements IComparer(Of Object()).Compare
            For Each n As Integer In manColumns
                Dim nResult As Integer = CompareValues(x(n), y(n))
                If nResult <> 0 Then Return nResult
            Next
            Return 0
        End Function

        Private Shared Function CompareValues(ByVal a As Object, ByVal b As Object) As Integer
            Dim bNullA As Boolean = a Is Nothing OrElse IsDBNull(a)
            Dim bNullB As Boolean = b Is Nothing OrElse IsDBNull(b)
            If bNullA OrElse bNullB Then Return CInt(IIf(bNullA, IIf(bNullB, 0, -1), 1))
            If TypeOf a Is String AndAlso TypeOf b Is String Then Return String.Compare(CStr(a), CStr(b), True, CultureInfo.InvariantCulture)
            If TypeOf a Is Date OrElse TypeOf b Is Date Then Return CDate(a).CompareTo(CDate(b))
            If IsNumeric(a) AndAlso IsNumeric(b) Then Return CDbl(a).CompareTo(CDbl(b))
            Return String.Compare(CStr(a), CStr(b), True, CultureInfo.InvariantCulture)
        End Function
    End Class
End Class
