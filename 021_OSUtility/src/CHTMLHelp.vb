Imports System
Imports System.Windows.Forms
Imports EldeLin

''' -----------------------------------------------------------------------------
''' Project	 : OSUtility
''' Class	 : CHTMLHelp
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' Helper class to display CHM outlook style help documentation
''' </summary>
''' <remarks>
''' </remarks>
''' -----------------------------------------------------------------------------
Public Class CHTMLHelp

	''' <summary>
	''' Display all the contents of the help file
	''' </summary>
	''' <param name="ctlControl">The control that will own the help</param>
	''' <param name="sPath">Path to the help file</param>
	''' <remarks>
	''' </remarks>
	Public Shared Sub DisplayContents(ByVal ctlControl As Control, ByVal sPath As String)

		Dim s As String = String.Empty
		Try
			Help.ShowHelp(ctlControl, sPath, HelpNavigator.TableOfContents)
		Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, s)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & s)
		End Try

	End Sub

	''' <summary>
	''' Display the Help Index
	''' </summary>
	''' <param name="ctlControl">The control that will own the help</param>
	''' <param name="sPath">Path to the help file</param>
	''' <remarks>
	''' </remarks>
	Public Shared Sub DisplayIndex(ByVal ctlControl As Control, ByVal sPath As String)

		Dim s As String = String.Empty
		Try
			Help.ShowHelp(ctlControl, sPath, HelpNavigator.Index)
		Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, s)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & s)
		End Try

	End Sub

	''' <summary>
	''' Display the help topic with the topicID
	''' </summary>
	''' <param name="ctlControl">The control that will own the help</param>
	''' <param name="sPath">Path to the help file</param>
	''' <param name="sTopicID">String name of the topicID in the CHM file</param>
	''' <remarks>
	''' </remarks>
	Public Shared Sub DisplayTopic(ByVal ctlControl As Control, ByVal sPath As String, _
				ByVal sTopicID As String)

		Dim s As String = String.Empty
		Try
			Help.ShowHelp(ctlControl, sPath, HelpNavigator.Topic, sTopicID)
		Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, s)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & s)
		End Try

	End Sub

	''' <summary>
	''' Display the search page of the help file
	''' </summary>
	''' <param name="ctlControl">The control that will own the help</param>
	''' <param name="sPath">Path to the help file</param>
	''' <remarks>
	''' </remarks>
	Public Shared Sub DisplaySearch(ByVal ctlControl As Control, ByVal sPath As String)

		Dim s As String = String.Empty
		Try
			Help.ShowHelp(ctlControl, sPath, HelpNavigator.Find, "")
		Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, s)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & s)
		End Try

	End Sub

End Class
