' Keeps an ordered list of CAIResult objects on top of CollectionBase, whose inner List stores the
' items and calls the overridden hooks before each change. Items arrive through three Add
' overloads that all funnel into the object overload, which returns the new zero-based index. The
' other members forward straight to List, wrapped in the same EldeLin filter-and-log pattern. The
' hooks reject any object whose runtime type name is not CAIResult, so a type check runs before
' every insert, set and remove.
Imports System.Collections.ObjectModel
Imports EldeLin

''' <summary>
''' Inheriting CollectionBase means List performs storage and calls OnValidate plus the matching On
''' hook before each change.
''' </summary>
Public Class CAIResults
    Inherits CollectionBase

    ''' <summary>
    ''' Nothing to initialise; CollectionBase creates the inner list itself.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' An index outside 0 to Count minus 1 makes the base list throw; in the getter, if the filter
    ''' lets the handler run, the result is Nothing instead.
    ''' </summary>
    Default Public Property Item(ByVal nIndex As Integer) As CAIResult
        Get
            Dim sProcName As String = String.Empty
            Try

                Dim oCAIResult As CAIResult

                ' The Object from List is narrowed to CAIResult here, which the hooks have already
                ' checked on the way in.
                oCAIResult = Me.List.Item(Index:=nIndex)

                Return oCAIResult

            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcName)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
            End Try
        End Get
        Set(ByVal Value As CAIResult)
            ' The setter has no handler, so OnValidate or OnSet failures and bad indexes reach the
            ' caller directly.
            Me.List.Item(Index:=nIndex) = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the index from IList.Add, so the first item gets 0 and the second 1; a logged
    ''' failure also leaves the result at 0.
    ''' </summary>
    Public Function Add(ByVal oValue As CAIResult) As Integer
        Dim sProcName As String = String.Empty
        Try

            ' Add an object to the end of the collection.
            Add = Me.List.Add(value:=oValue)

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcName)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Function


    ''' <summary>
    ''' Builds an entry whose ConditionResult stays False and defers to the object overload, so
    ''' validation and indexing live in one place.
    ''' </summary>
    Public Function Add(ByVal bSystem As Boolean, ByVal fValue As Single) As Integer
        Dim sProcName As String = String.Empty
        Try

            ' Add an object to the end of the collection.
            Dim oCAIResult As CAIResult

            oCAIResult = New CAIResult(bSystem, fValue)
            Return Add(oCAIResult)

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcName)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Function


    ''' <summary>
    ''' Same as the two-argument overload but passes bCondition through the chaining constructor.
    ''' </summary>
    Public Function Add(ByVal bSystem As Boolean, ByVal fValue As Single, ByVal bCondition As Boolean) As Integer
        Dim sProcName As String = String.Empty
        Try

            ' Add an object to the end of the collection.
            Dim oCAIResult As CAIResult

            oCAIResult = New CAIResult(bSystem, fValue, bCondition)
            Return Add(oCAIResult)

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcName)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Function


    ''' <summary>
    ''' Returns -1 when absent; matching uses Equals, which CAIResult does not override, so only the
    ''' same instance matches.
    ''' </summary>
    Public Function IndexOf(ByVal oValue As CAIResult) As Integer
        Dim sProcName As String = String.Empty
        Try

            ' Return the index of an object.
            Return Me.List.IndexOf(value:=oValue)


        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcName)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Function

    ''' <summary>
    ''' Valid nIndex runs from 0 to Count; Count appends, and later items shift up by one.
    ''' </summary>
    Public Sub Insert(ByVal nIndex As Integer, ByVal oValue As CAIResult)
        Dim sProcName As String = String.Empty
        Try

            ' Insert an object to the collection at the specified index.
            Me.List.Insert(Index:=nIndex, value:=oValue)

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcName)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Sub

    ''' <summary>
    ''' Removes the first matching instance; CollectionBase throws ArgumentException when the value
    ''' is not in the list.
    ''' </summary>
    Public Sub Remove(ByVal oValue As CAIResult)
        Dim sProcName As String = String.Empty
        Try

            ' Remove an object from the collection.
            Me.List.Remove(value:=oValue)

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcName)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Sub

    ''' <summary>
    ''' Matches by reference, so a different CAIResult with equal fields returns False.
    ''' </summary>
    Public Function Contains(ByVal oValue As CAIResult) As Boolean
        Dim sProcName As String = String.Empty
        Try

            ' Indicates whether the collection contains the specified object.
            Return Me.List.Contains(value:=oValue)

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcName)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Function

    ''' <summary>
    ''' String.Compare with ignoreCase True returns 0 on a match, so only a type named CAIResult in
    ''' any letter case passes; a derived class has a different Name and is rejected.
    ''' </summary>
    Protected Overrides Sub OnInsert(ByVal nIndex As Integer, ByVal oValue As Object)
        If String.Compare(oValue.GetType.Name, "CAIResult", True) <> 0 Then
            Throw New ArgumentException("oValue must be of type CAIResult.", "oValue")
        End If
    End Sub

    ''' <summary>
    ''' Applied on removal too, so removing an object of another type fails with ArgumentException
    ''' even before the list is searched.
    ''' </summary>
    Protected Overrides Sub OnRemove(ByVal nIndex As Integer, ByVal oValue As Object)
        If String.Compare(oValue.GetType.Name, "CAIResult", True) <> 0 Then
            Throw New ArgumentException("oValue must be of type CAIResult.", "oValue")
        End If
    End Sub

    ''' <summary>
    ''' Checks only the incoming object; oOldValue is not inspected.
    ''' </summary>
    Protected Overrides Sub OnSet(ByVal nIndex As Integer, _
       ByVal oOldValue As Object, ByVal oNewValue As Object)
        If String.Compare(oNewValue.GetType.Name, "CAIResult", True) <> 0 Then
            Throw New ArgumentException("oNewValue must be of type CAIResult.", "oNewValue")
        End If
    End Sub

    ''' <summary>
    ''' The base list calls this before Add, Insert, Remove and Set; a Nothing value makes GetType
    ''' throw NullReferenceException rather than this ArgumentException.
    ''' </summary>
    Protected Overrides Sub OnValidate(ByVal oValue As Object)
        If String.Compare(oValue.GetType().Name, "CAIResult", True) <> 0 Then
            Throw New ArgumentException("oValue must be of type CAIResult.")
        End If
    End Sub

End Class 'CAIResults
