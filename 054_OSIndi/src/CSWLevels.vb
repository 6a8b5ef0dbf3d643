' Keeps a cache of per-symbol level data, read from a Jet database through one ADO connection and
' kept in a list sorted by symbol. Callers add symbols one at a time with Add, or through the Item
' overload with bAdd set. Each Add asks CSWLevelData.CreateSWLevelData for the data. Reload
' refreshes every cached entry from the same connection. Both methods open the connection before
' database work and share one rule for closing it, so the connection is normally open only while
' one of them runs. Dispose releases the connection and drops the cache.
Option Explicit On

Imports System.Runtime.InteropServices
Imports EldeLin
Imports EldeLin.CUtility
Imports EldeLin.modOTError
Imports EldeLin.modLocalize
Imports OSUtility
Imports OSUtility.CUtility

Public Class CSWLevels
    Implements IDisposable

    ''' <summary>
    ''' Symbol keys mapped to CSWLevelData values. Being a SortedList, index positions follow key
    ''' order, not the order symbols were added.
    ''' </summary>
    Private moSWLevelData As SortedList
    ''' <summary>
    ''' One connection shared by Add and Reload. It is created in the constructor but not opened
    ''' there.
    ''' </summary>
    Private moSWLevelsConn As CADOConnection
    ''' <summary>
    ''' Keep-open mode. When True, Add and Reload open the connection only if it is closed and leave
    ''' it open afterwards. When False, each call opens it and its Finally block closes it again.
    ''' </summary>
    Private mbLeaveDBOpen As Boolean

    ''' <summary>
    ''' The store reads the Jet database at sDatabasePath; symbols are loaded as they are asked for.
    ''' </summary>
    Public Sub New(ByVal sDatabasePath As String)
        ' The cache starts empty and is filled only by Add.
        moSWLevelData = New SortedList
        moSWLevelsConn = New CADOConnection(CADOConnection.FormatDSNJET(sDatabasePath))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Const sPROC As String = "CSWLevels.Dispose"

        Dim sEXCEPTION_INFO As String = String.Empty

        Try

            ' In keep-open mode the connection may still be open here. In the other mode Add and
            ' Reload have already closed it in their Finally blocks.
            If mbLeaveDBOpen Then moSWLevelsConn.Close()

            moSWLevelsConn.Dispose()
            moSWLevelsConn = Nothing
            moSWLevelData = Nothing

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEXCEPTION_INFO)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEXCEPTION_INFO)
        End Try

    End Sub

    Public Sub Reload()
        Const sPROC As String = "CSWLevels.ReLoad"

        Dim sEXCEPTION_INFO As String = String.Empty

        Try

            If Not mbLeaveDBOpen Then
                moSWLevelsConn.Open()
            Else
                ' Reopens the connection only if it is closed, so a connection left open by
                ' keep-open mode is reused rather than reopened.
                If moSWLevelsConn.State = ConnectionState.Closed Then moSWLevelsConn.Open()
            End If

            Dim x As Integer
            ' Walks the entries in sorted key order, handing every entry the same open connection
            ' so each one refetches its own data. An empty cache just opens and closes the
            ' connection.
            For x = 0 To moSWLevelData.Count - 1
                Dim osd As CSWLevelData = moSWLevelData.GetByIndex(x)
                osd.LoadData(moSWLevelsConn)
            Next

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEXCEPTION_INFO)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEXCEPTION_INFO)
        Finally
            If Not mbLeaveDBOpen AndAlso moSWLevelsConn.State <> ConnectionState.Closed Then moSWLevelsConn.Close()
        End Try

    End Sub

    Default Public ReadOnly Property Item(ByVal nIndex As Integer) As CSWLevelData
        Get

            Const sPROC As String = "CSWLevels.Item(1)"

            Dim osd As CSWLevelData
            Dim sEXCEPTION_INFO As String = String.Empty

            Try

                ' The index is a position in sorted key order. For example, after adding "B" and
                ' then "A", index 0 is "A".
                osd = moSWLevelData.GetByIndex(nIndex)

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEXCEPTION_INFO)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEXCEPTION_INFO)
            End Try

            Return osd

        End Get

    End Property


    Default Public ReadOnly Property Item(ByVal sSymbol As String) As CSWLevelData
        Get

            Const sPROC As String = "CSWLevels.Item(2)"

            Dim osd As CSWLevelData
            Dim sEXCEPTION_INFO As String = String.Empty

            Try

                ' The non-generic SortedList indexer gives Nothing for a key that is not stored,
                ' so an unknown symbol yields Nothing.
                osd = moSWLevelData.Item(sSymbol)

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEXCEPTION_INFO)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEXCEPTION_INFO)
            End Try

            Return osd

        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal sSymbol As String, ByVal bAdd As Boolean) As CSWLevelData
        Get

            Const sPROC As String = "CSWLevels.Get_Item"

            Dim osd As CSWLevelData
            Dim sEXCEPTION_INFO As String = String.Empty

            Try

                ' A missing symbol is loaded only when bAdd is True. Otherwise Nothing is returned
                ' without touching the database.
                If Not moSWLevelData.Contains(sSymbol) Then
                    If bAdd Then
                        Add(sSymbol)
                    Else
                        Item = Nothing
                        Exit Property
                    End If
                End If

                ' If Add stored nothing because the symbol had no data, this lookup finds no key
                ' and returns Nothing.
                osd = moSWLevelData.Item(sSymbol)

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEXCEPTION_INFO)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEXCEPTION_INFO)
            End Try

            Return osd

        End Get
    End Property

    Public Function Add(ByVal sSymbol As String) As Integer
        Const sPROC As String = "CSWLevels.Add"

        Dim aData As CSWLevelData
        Dim sEXCEPTION_INFO As String = String.Empty

        Try

            ' A duplicate symbol raises an exception rather than replacing the stored data.
            If moSWLevelData.Contains(sSymbol) Then
                Throw New Exception(TL("Unable to add symbol " & sSymbol & ". Symbol is already loaded."))
            End If

            If Not mbLeaveDBOpen Then
                moSWLevelsConn.Open()
            Else
                If moSWLevelsConn.State = ConnectionState.Closed Then moSWLevelsConn.Open()
            End If

            aData = CSWLevelData.CreateSWLevelData(moSWLevelsConn, sSymbol)

            ' A symbol with no data is not stored and -1 is returned. The Finally closes the
            ' connection again outside keep-open mode.
            If aData Is Nothing Then
                Return -1
            Else
                moSWLevelData.Add(sSymbol, aData)
                ' The position is looked up after insertion because it depends on sort order. For
                ' example, adding "A" when "B" is already stored returns 0 and moves "B" to 1.
                Return IndexOf(sSymbol)
            End If


        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEXCEPTION_INFO)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEXCEPTION_INFO)
        Finally
            If Not mbLeaveDBOpen AndAlso moSWLevelsConn.State <> ConnectionState.Closed Then moSWLevelsConn.Close()
        End Try

        ' Reached only when the Catch has handled an exception, so a failed add also reports -1.
        Return -1

    End Function

    Public Function IndexOf(ByVal sSymbol As String) As Integer
        Const sPROC As String = "CSWLevels.IndexOf"

        Dim sEXCEPTION_INFO As String = String.Empty

        Try

            ' IndexOfKey gives -1 for a symbol that is not stored.
            IndexOf = moSWLevelData.IndexOfKey(sSymbol)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEXCEPTION_INFO)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEXCEPTION_INFO)
        End Try

    End Function

    Public Sub Remove(ByVal sSymbol As String)
        Const sPROC As String = "CSWLevels.Remove"

        Dim sEXCEPTION_INFO As String = String.Empty

        Try

            ' Removing a symbol that is not stored leaves the list unchanged. Later entries shift
            ' down one index after a removal.
            moSWLevelData.Remove(sSymbol)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEXCEPTION_INFO)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEXCEPTION_INFO)
        End Try

    End Sub


    Public Function Contains(ByVal sSymbol As String) As Boolean
        Const sPROC As String = "CSWLevels.Contains"

        Dim sEXCEPTION_INFO As String = String.Empty

        Try

            Return moSWLevelData.Contains(sSymbol)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEXCEPTION_INFO)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEXCEPTION_INFO)
        End Try

    End Function


End Class
