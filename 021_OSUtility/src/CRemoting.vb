' Sets up, tears down and configures .NET Remoting over TCP. InitializeRemoteChannel builds a TCP
' channel with binary formatters on both the client and server side, registers it and returns it.
' The caller keeps that channel and later passes it to TerminateRemoteChannel, which stops
' listening and unregisters it. EnableCustomErrors uses reflection to change the remoting
' configuration's private error mode. Each method runs inside a filter that gathers native
' exception details into a string for the log.
Imports EldeLin
Imports System.Reflection
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Tcp
Imports System.Runtime.Serialization.Formatters

Public Class CRemoting

	<CLSCompliant(False)> _
	Public Shared Function InitializeRemoteChannel(ByVal nPort As Integer, ByVal bAllowRemoteRequests As Boolean, ByVal nServerLevel As TypeFilterLevel) As TcpChannel

		Dim sNative As String
		sNative = String.Empty

		Try

			Dim oServerProvider As BinaryServerFormatterSinkProvider
			Dim oClientProvider As BinaryClientFormatterSinkProvider
			Dim oProperties As New Hashtable

			Try
				oProperties("name") = ""
				oProperties("port") = nPort
				' The caller's flag is inverted here: True lets other machines call in, and False
				' limits the channel to local requests.
				oProperties("rejectRemoteRequests") = Not bAllowRemoteRequests

				oClientProvider = New BinaryClientFormatterSinkProvider
				oServerProvider = New BinaryServerFormatterSinkProvider
				' The server sink's filter level decides which types incoming calls may
				' deserialize.
				oServerProvider.TypeFilterLevel = nServerLevel

				Dim oChannel As New TcpChannel(oProperties, oClientProvider, oServerProvider)
				ChannelServices.RegisterChannel(oChannel)

				Return oChannel

			Catch ex As Exception
				' Managed failures, such as the port already being in use, are logged and give
				' Nothing, so callers must check the result before using it.
				LogError(ex, Err.Number, Err.Description & vbNewLine & "WARNING! Remoting applications (like OmniPilot) will not function properly.", True)
				Return Nothing
			End Try

		Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNative)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNative, False)
		End Try

	End Function

	<CLSCompliant(False)> _
	Public Shared Sub TerminateRemoteChannel(ByVal oChannel As TcpChannel)

		Dim sNative As String
		sNative = String.Empty

		Try

			' The Nothing check lets a failed InitializeRemoteChannel result be passed straight
			' in.
			If oChannel IsNot Nothing Then
				oChannel.StopListening(Nothing)
				ChannelServices.UnregisterChannel(oChannel)
			End If

		Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNative)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNative, False)
		End Try

	End Sub

	Public Shared Sub EnableCustomErrors()

		Dim sNative As String
		sNative = String.Empty

		Try

			' The handler type and the enum are internal to the remoting assembly, so they are
			' looked up by name. If either lookup fails, the next call throws.
			Dim oRemotingAssembly As Reflection.Assembly = Reflection.Assembly.GetAssembly(GetType(Runtime.Remoting.RemotingConfiguration))
			Dim oHandlerType As Type = oRemotingAssembly.GetType("System.Runtime.Remoting.RemotingConfigHandler")
			Dim oOffField As FieldInfo = oRemotingAssembly.GetType("System.Runtime.Remoting.CustomErrorsModes").GetField("Off")

			' Setting the private static mode to Off makes remoting send full exception details to
			' remote callers instead of a generic message.
			oHandlerType.GetField("_errorMode", BindingFlags.Static Or BindingFlags.NonPublic).SetValue(Nothing, oOffField.GetValue(Nothing))

		Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNative)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNative, False)
		End Try

	End Sub

End Class
