' Wraps a CSymbolList in a tree node captioned with the list's ListName, and lets callers replace
' that caption with a space-padded version.
Option Strict On
Option Explicit On

Imports EldeLin
Imports OSVendorUtils
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports OSUtility

Public Class CNSTreeNodeSymbolList
    Inherits CNSTreeNodeBase

    Private ReadOnly moSymbolList As CSymbolList

    Public Sub New(ByVal oSymbolList As CSymbolList)
        ' The base caption is read from oSymbolList before the list is stored, so a null list
        ' fails here.
        MyBase.New(oSymbolList.ListName)
        moSymbolList = oSymbolList
    End Sub

    Public ReadOnly Property SymbolList() As CSymbolList
        Get
            Return moSymbolList
        End Get
    End Property

    ''' <summary>
    ''' Text read back afterwards holds value followed by 2000 spaces.
    ''' </summary>
    Public WriteOnly Property SetText() As String
        Set(ByVal value As String)

            Dim sErrorInfo As String = String.Empty

            Try

                'have to pad the text to preserve all fonts when using VS exp control that doesn't support multiple fonts
                Text = value & New String(" "c, 2000)

            Catch ex As System.Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sErrorInfo)
                ' Only exceptions the When filter accepts reach this handler, and whatever
                ' sErrorInfo holds after the filter is added to the log; others propagate to the
                ' caller.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrorInfo, False)
            End Try
        End Set
    End Property

End Class
