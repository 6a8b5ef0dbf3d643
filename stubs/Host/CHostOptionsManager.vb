''' <summary>
''' The host's option data manager (goOptionsTelvoDexager) as the strategy blocks use it: the option data of a symbol is
''' SYMBOL.options.csv in the bars' folder (CHostOptionData), or none (Nothing) where there is no such file. It downloads
''' nothing; any other call throws NotSupportedException.
''' </summary>
Public Class CHostOptionsManager
    Inherits RealProxy

    Private ReadOnly msFolder As String

    Private Sub New(ByVal sFolder As String)
        MyBase.New(GetType(IOptionsTelvoDexager))
        msFolder = sFolder
    End Sub

    Public Shared Function Create(ByVal sFolder As String) As IOptionsTelvoDexager
        Return CType(New CHostOptionsManager(sFolder).GetTransparentProxy(), IOptionsTelvoDexager)
    End Function

    Public Overrides Function Invoke(ByVal oMessage As IMessage) As IMessage
        Dim oCall As IMethodCallMessage = CType(oMessage, IMethodCallMessage)
        If oCall.MethodName <> "LoadOptionable" Then
            Return New ReturnMessage(New NotSupportedException("the host stand-in's option data manager does not supply " & oCall.MethodName), oCall)
        End If
        Dim sSymbol As String = CStr(oCall.Args(0))
        Dim sPath As String = Path.Combine(msFolder, sSymbol & ".options.csv")
        Dim oData As IOptionable = Nothing
        If sSymbol.IndexOfAny(Path.GetInvalidFileNameChars()) < 0 AndAlso File.Exists(sPath) Then oData = CHostOptionData.FromCsv(sPath)
        Return New ReturnMessage(oData, Nothing, 0, oCall.LogicalCallContext, oCall)
    End Function

End Class
