' Exposes the flow-chart control's strategy, auto-select, template block type, block ID and
' edit-mode state as properties over private backing fields. Each getter returns its field inside
' a Try whose Catch runs only when FilterNativeException, called with the current exception
' pointers, accepts the exception. The caught error is then logged with the managed stack followed
' by sNativeStack. Setters store the value directly with no checks, so Nothing for the list or
' string is kept as given.
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports EldeLin.modOTError

#Region "ctlStrategyFlowChart"
Partial Public Class ctlStrategyFlowChart
    Inherits EldeLin.ctlBase

#Region "Controls"

#End Region

#Region "Block Labels"

#End Region

#Region "Strategy"

    ''' <summary>
    ''' Property to identify strategy includes trading strategies
    ''' </summary>
    Public Property StrategyEnabled As Boolean
        Get
            ' sNativeStack starts empty and becomes the text logged under the native stack
            ' heading; every getter below repeats this pattern.
            Dim sNativeStack As String = String.Empty
            Try
                Return mbStrategyEnabled
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                ' After logging, control leaves the Try without a Return, so the getter yields the
                ' Boolean default False; every getter passes False as LogError's last argument.
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get

        Set(value As Boolean)
            mbStrategyEnabled = value
        End Set
    End Property

#End Region

#Region "Private Variables"

    ''' <summary>
    ''' Reads and writes mbAutoSelectChcked; on a caught error the getter yields False.
    ''' </summary>
    Public Property AutoSelectChecked As Boolean
        Get
            Dim sNativeStack As String = String.Empty
            Try
                Return mbAutoSelectChcked
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get

        Set(value As Boolean)
            mbAutoSelectChcked = value
        End Set
    End Property

#End Region

#Region "Properties"

    ''' <summary>
    ''' Holds the template block types that were chosen from the template.
    ''' </summary>
    Public Property TemplateBlockTypes As List(Of String)
        Get
            Dim sNativeStack As String = String.Empty
            Try
                ' Returns the stored list reference itself, so callers that add or remove block
                ' types change the control's own list.
                Return moTemplateCheckedBlockTypes
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                ' On a caught error this getter yields Nothing instead of a list.
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
        Set(value As List(Of String))
            ' The assigned list is kept by reference, not copied, so later changes by the caller
            ' show through this property.
            moTemplateCheckedBlockTypes = value
        End Set
    End Property

    ''' <summary>
    ''' ID of the Block - String
    ''' </summary>
    Public Property BlockID As String

        Get
            Dim sNativeStack As String = String.Empty
            Try
                Return msBlockID
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                ' On a caught error the block ID comes back as Nothing, not String.Empty.
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
        Set(value As String)
            msBlockID = value
        End Set
    End Property

    ''' <summary>
    ''' Property to hold the EditMode enabled or disabled - Boolean
    ''' </summary>
    Public Property EditMode As Boolean
        Get
            Dim sNativeStack As String = String.Empty
            Try
                Return mbEditMode
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                ' On a caught error the getter yields False, so edit mode reads as disabled.
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
        Set(value As Boolean)
            mbEditMode = value
        End Set
    End Property

#End Region
End Class
#End Region
