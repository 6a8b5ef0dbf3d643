''' <summary> A Tracelistener for writing Debug.Write statements 
''' to the debug window.</summary>
''' <remarks> At this time, this does not seem to work, 
''' as it needs to be bound to the dispatcher. Instead, see 
''' frmIDE.ShowDebugMessage.</remarks>
Friend Class CListener
    Inherits System.Diagnostics.TraceListener

    Private moFrm As frmIDE
    ''' <summary>
    ''' This default is returned until a caller assigns Name.
    ''' </summary>
    Private msName As String = "VBA.CListener"

    Public Sub New(oFrm As frmIDE)
        moFrm = oFrm
    End Sub

    Public Overrides Property Name As String
        Get
            Return msName
        End Get
        Set(value As String)
            msName = value
        End Set
    End Property

    ''' <summary>
    ''' The TraceListener base starts with NeedIndent set, so the first write of each line gets the
    ''' indent prefix.
    ''' </summary>
    Public Overloads Overrides Sub Write(sMessage As String)
        If NeedIndent Then
            Me.WriteIndent()
        End If
        moFrm.ShowDebugMessage(sMessage, True)
    End Sub

    Public Overloads Overrides Sub Write(oObj As Object)
        If NeedIndent Then
            Me.WriteIndent()
        End If
        moFrm.ShowDebugMessage(If(oObj Is Nothing, "", oObj.ToString), True)
    End Sub

    Public Overloads Overrides Sub WriteLine(sMessage As String)
        If NeedIndent Then
            Me.WriteIndent()
        End If
        moFrm.ShowDebugMessage(sMessage & vbNewLine, True)
        NeedIndent = True
    End Sub

    Public Overloads Overrides Sub WriteLine(oObj As Object)
        If NeedIndent Then
            Me.WriteIndent()
        End If
        moFrm.ShowDebugMessage(If(oObj Is Nothing, "", oObj.ToString) & vbNewLine, True)
        NeedIndent = True
    End Sub

    Protected Overrides Sub WriteIndent()
        ' The indent is IndentLevel times IndentSize spaces, e.g. 2 × 4 gives 8.
        moFrm.ShowDebugMessage(Space(IndentLevel * IndentSize), True)
        ' Cleared so that later writes on the same line are not indented again.
        NeedIndent = False
    End Sub

    Public Overrides Sub Flush()
        moFrm.FlushDebugWindow()
    End Sub

End Class
