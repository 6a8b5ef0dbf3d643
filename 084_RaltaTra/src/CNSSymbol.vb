' A value object for one traded symbol, identified by its symbol text, country, exchange and
' symbol type, with a composite key built from all four and an optional set of group names.
' Initialize sets the identity fields, rebuilds the key and clears the groups. AddGroup fills the
' group set, and GetGroups and NumGroups read it back. Every member runs its work inside a Try
' whose filter passes native exception details to modOTError.LogError. When that filter accepts an
' exception, the exception is logged and not rethrown, so a function or getter then returns its
' type's default value.
Option Strict On

Imports System.Collections.Specialized
Imports System.Runtime.InteropServices
Imports EldeLin

''' <summary>
''' The three GUIDs are the COM class, interface and event identifiers, so COM clients can create
''' and call this class.
''' </summary>
<ComClass("ED71580C-C07D-4C2B-9172-DACD611C54DF", "30803157-72B9-444C-AC6C-7B38562DA5A7", "2B4859E2-18F2-4F1D-9678-A9CFEE1563D0")>
Public Class CNSSymbol
    Private msSymbol As String
    Private msCountry As String
    Private msExchange As String
    Private mnSymbolType As enuSymbolType
    Private msKey As String
    ''' <summary>
    ''' Stays Nothing until the first AddGroup call, and Initialize sets it back to Nothing, so
    ''' readers must treat Nothing as an empty set.
    ''' </summary>
    Private mcolGroups As StringCollection

    ''' <summary>
    ''' No member here reads or writes these four public fields; callers set and read them directly.
    ''' </summary>
    Public Weight As Single
    Public GCorr As Single
    Public GBeta As Single
    Public GRelStr As Single

    ''' <summary>
    ''' Leaves every field unset, so Key is Nothing and no groups exist until Initialize is called;
    ''' COM creation goes through this constructor.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
        Initialize(sSymbol, sCountry, sExchange, nSymbolType)
    End Sub

    Public Sub Initialize(ByVal sSymbol As String, ByVal sCountry As String, _
                            ByVal sExchange As String, _
                            ByVal nSymbolType As enuSymbolType)
        Dim sNativeInfo As String = String.Empty
        Try
            msSymbol = sSymbol
            msCountry = sCountry
            msExchange = sExchange
            mnSymbolType = nSymbolType
            ' The enum is converted to Integer so the key holds its number rather than its name.
            ' For example, "ABC", "US", "X" with a type whose value is 2 gives "ABC;US;X;2". VB's
            ' & treats Nothing as an empty string, so all-Nothing parts give ";;;0".
            msKey = msSymbol & ";" & msCountry & ";" & msExchange & ";" & CType(mnSymbolType, Integer)

            ' Calling Initialize again on an existing object discards any groups added before.
            mcolGroups = Nothing
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Sub AddGroup(ByVal sGroup As String)
        Dim sNativeInfo As String = String.Empty
        Try
            If mcolGroups Is Nothing Then mcolGroups = New StringCollection
            ' StringCollection.Contains compares strings exactly and case-sensitively, so "Tech"
            ' and "tech" are both kept, while a repeated "Tech" is ignored. Insertion order is
            ' preserved.
            If Not mcolGroups.Contains(sGroup) Then mcolGroups.Add(sGroup)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the group count and fills asGroups in insertion order. For example, adding "A", "B",
    ''' then "A" again returns 2 with {"A","B"}. With no groups it returns 0 and leaves the caller's
    ''' array as it was.
    ''' </summary>
    Public Function GetGroups(ByRef asGroups() As String) As Integer
        Dim sNativeInfo As String = String.Empty
        Try
            If mcolGroups Is Nothing OrElse mcolGroups.Count = 0 Then
                GetGroups = 0
                Exit Function
            End If
            ReDim asGroups(mcolGroups.Count - 1)
            mcolGroups.CopyTo(asGroups, 0)
            GetGroups = mcolGroups.Count
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' These getters only return what the last Initialize stored; nothing recomputes them.
    ''' </summary>
    Public ReadOnly Property Symbol() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Symbol = msSymbol
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property Country() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Country = msCountry
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property Exchange() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Exchange = msExchange
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property SymbolType() As enuSymbolType
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                SymbolType = mnSymbolType
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property Key() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Key = msKey
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Reports 0 both before any AddGroup and after Initialize has cleared the set.
    ''' </summary>
    Public ReadOnly Property NumGroups() As Integer
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                If mcolGroups Is Nothing Then
                    NumGroups = 0
                    Exit Property
                End If

                NumGroups = mcolGroups.Count
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Shared helper that needs no instance. A leading "$" or "." marks an index, so "$X" and ".X"
    ''' give enuSymbolTypeIndex, while "ABC" gets CCustomGroupManager's shared default type. A
    ''' Nothing argument makes StartsWith throw, which goes to the error filter.
    ''' </summary>
    Public Shared Function TypeFromSymbol(ByVal sSymbol As String) As enuSymbolType
        Dim sNativeInfo As String = String.Empty
        Try
            If sSymbol.StartsWith("$") Then
                TypeFromSymbol = enuSymbolType.enuSymbolTypeIndex
            ElseIf sSymbol.StartsWith(".") Then
                TypeFromSymbol = enuSymbolType.enuSymbolTypeIndex
            Else
                TypeFromSymbol = CCustomGroupManager.mnDefSymbolType
            End If
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Uses only its arguments, not this object's own symbol or country. The name is read from
    ''' hiData's tSymbol only when GetSymbolInfo returns True; otherwise the result is Nothing.
    ''' </summary>
    Public Function GetSymbolName(ByVal sCountry As String, ByVal sSymbol As String) As String
        Dim hiData As TypeHistoryInfo
        Dim sNativeInfo As String = String.Empty
        Try
            If GetSymbolInfo(sCountry, sSymbol, hiData) Then
                GetSymbolName = hiData.tSymbol.sName
            Else
                GetSymbolName = Nothing
            End If
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function
End Class
