' Defines tree nodes for a symbol list's folder view: a base node that keeps a separately stored
' check-box state, and a folder node that carries a CSymbolListFolder and is labelled with its
' FolderName. Both property getters wrap the read in a Try whose filter passes the exception
' pointers and a native-info string to modOTError before logging.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports EldeLin

Public MustInherit Class CNSTreeNodeBase
    Inherits System.Windows.Forms.TreeNode

    Private mnCheckBoxState As enuCheckBoxState

    ''' <summary>
    ''' This is a stored value only. Setting it does not change TreeNode.Checked or redraw the node,
    ''' so the display must be updated separately.
    ''' </summary>
    Public Property CheckBoxState() As enuCheckBoxState
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' If the filter accepts an exception here, the error is logged with sNativeInfo
                ' appended to the stack trace, and the getter returns the enum's default value.
                CheckBoxState = mnCheckBoxState
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal value As enuCheckBoxState)
            mnCheckBoxState = value
        End Set
    End Property

    ''' <summary>
    ''' The text becomes the node's displayed label.
    ''' </summary>
    Public Sub New(ByVal text As String)
        MyBase.New(text)
        Dim sTemp As String = String.Empty
    End Sub
End Class

Public Class CNSTreeNodeFolder
    Inherits CNSTreeNodeBase

    Private moFolder As CSymbolListFolder

    Public Sub New(ByVal oFolder As CSymbolListFolder)
        ' oFolder must not be Nothing, because FolderName is read before the field is set. The
        ' label is copied once, so it does not follow later folder renames.
        MyBase.New(oFolder.FolderName)
        moFolder = oFolder
    End Sub

    Public ReadOnly Property Folder() As CSymbolListFolder
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' On a logged exception, this returns Nothing instead of the folder.
                Folder = moFolder
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property
End Class
