' Splits a SQL statement into a source part, a WHERE clause and an ORDER BY clause, keeps them in
' three fields, and rebuilds the full statement from them on request. Setting SQL re-parses and
' replaces all three parts, while Source, Criteria and Sort can each be read or replaced on their
' own. Getters run their read inside a Try whose filter passes native exception pointers to
' FilterNativeException and, when it matches, sends the exception and the native stack text to
' LogError.
Option Strict Off

Imports EldeLin

<ComClass("95A0EE10-97D0-42A4-94D0-3AF4A422E323", "8C02E71E-EB40-4EFE-9707-BE7305DDA5A9")> _
Public Class CSQL
    Private msSource As String = ""
    Private msCriteria As String = ""
    Private msSort As String = ""
    Private msLastError As String = String.Empty


    ''' <summary>
    ''' Cuts ORDER BY off first, so a WHERE search in the remainder cannot absorb the sort clause;
    ''' "SELECT * FROM T WHERE a=1 ORDER BY b" gives source "SELECT * FROM T", criteria "WHERE a=1"
    ''' and sort "ORDER BY b", with keywords kept.
    ''' </summary>
    Private Sub Initialize(ByVal sSQL As String)
        Dim x As Integer

        ' Case-insensitive and 1-based; the first match wins, and 0 means not found, which If
        ' treats as False.
        x = InStr(sSQL, "order by ", CompareMethod.Text)
        If x Then
            msSort = Trim(Mid(sSQL, x))
            sSQL = Trim(Left(sSQL, x - 1))
        Else
            msSort = ""
        End If

        x = InStr(sSQL, "where ", CompareMethod.Text)
        If x Then
            msCriteria = Trim(Mid(sSQL, x))
            sSQL = Trim(Left(sSQL, x - 1))
        Else
            msCriteria = ""
        End If

        msSource = Trim(sSQL)
    End Sub


    ''' <summary>
    ''' Parts are joined with single spaces and empty parts are skipped; stored keywords come from
    ''' the parts themselves, so text set through Criteria or Sort needs its own WHERE or ORDER BY.
    ''' </summary>
    Private Function GetFullSQL() As String
        Dim sSQL As String

        sSQL = msSource
        If msCriteria.Length > 0 Then sSQL = sSQL & " " & msCriteria
        If msSort.Length > 0 Then sSQL = sSQL & " " & msSort

        GetFullSQL = sSQL
    End Function


    Public Property SQL() As String
        Get
            Dim sNativeStack As String = String.Empty

            Try

                ' If the filter catches an exception, nothing is assigned and the getter returns
                ' Nothing.
                SQL = GetFullSQL()

            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, _
                                                            sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

            End Try
        End Get
        Set(ByVal Value As String)
            Initialize(Value)
        End Set
    End Property


    Public Property Source() As String
        Get
            Dim sNativeStack As String = String.Empty

            Try

                Source = msSource

            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, _
                                                            sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

            End Try
        End Get
        Set(ByVal Value As String)
            ' Only trims; the text is not parsed, so it is joined as given.
            msSource = Value.Trim()
        End Set
    End Property


    Public Property Criteria() As String
        Get
            Dim sNativeStack As String = String.Empty

            Try

                Criteria = msCriteria

            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, _
                                                            sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
        Set(ByVal Value As String)
            msCriteria = Value.Trim()
        End Set
    End Property


    Public Property Sort() As String
        Get
            Dim sNativeStack As String = String.Empty

            Try

                Sort = msSort

            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, _
                                                            sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
        Set(ByVal Value As String)
            ' A value of Nothing makes Trim throw before the field changes.
            msSort = Value.Trim()
        End Set
    End Property

End Class
