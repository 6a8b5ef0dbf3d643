' Maps condition strings to integer indexes kept in the ConditionInfo table of a DAO results
' database, and maps indexes back to strings. SetCondition stores the current condition and
' resolves its index, inserting the condition through a stored query when it is not yet in the
' table. InsertConditionInfo and DeleteConditionInfo act on that current condition, so
' SetCondition has to come first. Reverse lookups are cached per instance, and a delete removes
' the affected entries from the cache.
Imports dao

Public Class CConditionManager

#Region "Private Data..."
    Private Const CONDITION_INFO_TABLE = "ConditionInfo"

    Private Const INDEX_SEEK_INFO = "_SEEK_CONDITIONS"
    Private Const INDEX_SEEK_INDEX = "_SEEK_INDEX"

    Private Const QUERYDEF_INSERT = "_INSERT_CONDITION"
    Private Const QUERYDEF_DELETE = "_DELETE_CONDITION"

    ''' <summary>
    ''' May be Nothing; lookups then return "" or index 0 without touching a database.
    ''' </summary>
    Private moDBResults As Database
    Private msCondition As String
    Private mnConditionIndex As Integer
    ''' <summary>
    ''' Cache keyed by condition index, holding the condition string or "" when no row matched.
    ''' </summary>
    Private mcolConditions As SortedList

#End Region
#Region "Constructors..."
    Public Sub New(ByVal oDBResults As Database)
        moDBResults = oDBResults
        mcolConditions = New SortedList
    End Sub
#End Region
#Region "Public Methods..."
    ''' <summary>
    ''' A Nothing or empty condition sets index -1 and performs no database access.
    ''' </summary>
    Public Sub SetCondition(ByVal sCondition As String)

        If Not (sCondition Is Nothing) AndAlso sCondition.Length > 0 Then

            msCondition = sCondition
            mnConditionIndex = GetConditionIndex()
        Else
            msCondition = ""
            mnConditionIndex = -1
        End If

    End Sub
    Public Function GetCondition(ByVal nConditionIndex As Integer) As String

        Dim sCondition As String
        Dim oRS As Recordset

        ' Results are cached for the object's lifetime, including "" for an index with no row.
        ' Later database changes, other than DeleteConditionInfo's, are not seen.
        If mcolConditions.Contains(nConditionIndex) Then
            Return mcolConditions(nConditionIndex)
        End If

        If moDBResults Is Nothing Then
            Return ""
        End If

        oRS = moDBResults.OpenRecordset(CONDITION_INFO_TABLE, RecordsetTypeEnum.dbOpenTable)

        Try
            oRS.Index = CONDITION_INFO_TABLE & INDEX_SEEK_INDEX
            oRS.Seek("=", nConditionIndex)

            If Not oRS.NoMatch Then
                sCondition = oRS.Fields("Condition").Value
            Else
                sCondition = ""
            End If

        Finally
            oRS.Close()
        End Try

        ' Contains was checked above, so Add cannot meet a duplicate key here.
        mcolConditions.Add(nConditionIndex, sCondition)

        Return sCondition
    End Function

    Public Function InsertConditionInfo() As Boolean

        Dim oQueryDef As QueryDef

        oQueryDef = moDBResults.QueryDefs(CONDITION_INFO_TABLE & QUERYDEF_INSERT)
        ' The parameter comes from msCondition, so the condition set by SetCondition is what gets
        ' inserted; True is returned whenever Execute does not throw.
        oQueryDef.Parameters("parCondition").Value = msCondition
        oQueryDef.Execute()

        Return True
    End Function
    Public Function DeleteConditionInfo() As Boolean

        Dim oQueryDef As QueryDef

        If moDBResults Is Nothing Then
            Return False
        End If

        oQueryDef = moDBResults.QueryDefs(CONDITION_INFO_TABLE & QUERYDEF_DELETE)
        oQueryDef.Parameters("parCondition").Value = msCondition
        oQueryDef.Execute()

        ' IndexOfValue returns -1 once no entry holds the string; the loop repeats because several
        ' indexes could be cached with the same text, e.g. indexes 3 and 7 both holding "A>B".
        Dim nPos As Integer = mcolConditions.IndexOfValue(msCondition)
        Do While nPos >= 0
            mcolConditions.RemoveAt(nPos)
            nPos = mcolConditions.IndexOfValue(msCondition)
        Loop

        Return True
    End Function
    Public ReadOnly Property ConditionIndex() As Integer
        Get
            Return mnConditionIndex
        End Get
    End Property
    Public ReadOnly Property TableName() As String
        Get
            Return CONDITION_INFO_TABLE
        End Get
    End Property
#End Region
#Region "Private Methods..."

    ''' <summary>
    ''' Seeks the condition on the info index and returns its ConditionIndex; when the condition is
    ''' missing, it inserts it and seeks once more. If that second seek still finds nothing, the
    ''' function returns its default of 0.
    ''' </summary>
    Private Function GetConditionIndex() As Integer
        Dim oRS As Recordset

        If moDBResults Is Nothing Then
            Return 0
        End If

        oRS = moDBResults.OpenRecordset(CONDITION_INFO_TABLE, RecordsetTypeEnum.dbOpenTable)

        Try
            oRS.Index = CONDITION_INFO_TABLE & INDEX_SEEK_INFO
            oRS.Seek("=", msCondition)

            If Not oRS.NoMatch Then
                GetConditionIndex = oRS.Fields("ConditionIndex").Value
            Else
                'Conditions aren't added via formula analyser, this code emulates
                '  the formula analyser and adds conditions on the fly.
                InsertConditionInfo()

                ' The same recordset is reused, so this seek reads the index that the insert query
                ' gave the new row.
                oRS.Seek("=", msCondition)
                If Not oRS.NoMatch Then
                    Return oRS.Fields("ConditionIndex").Value
                End If
            End If

        Finally
            oRS.Close()
        End Try

    End Function

#End Region
End Class
