' Wraps the NSP-31 support strategy as a voting block that runs only when its support file is
' present and the user is authorized. LoadSettings builds the block's unique ID, checks for the
' support file and loads the inner strategy from it, and the result of that check in mbDisabled
' decides whether Analyze and EditSettingsEx do any work. Each public member logs exceptions that
' FilterNativeException accepts, together with the native stack text it places in sEC, and does
' not rethrow them.
Imports System.Runtime.Serialization
Imports System.Security.Permissions

Imports EldeLin
Imports EldeLin.modLocalize
Imports EldeLin.modOTError

Imports OSUtility
Imports OSUtility.modAppUtils
Imports OSUtility.modFileUtils
Imports OSUtility.modAIUtils

<Serializable()>
Public Class CBlockNSP
	Inherits CBlockNSPBase
	Implements ISerializable

	''' <summary>
	''' Set by LoadSettings to True when the support file is absent; Analyze and EditSettingsEx read
	''' it.
	''' </summary>
	Private mbDisabled As Boolean

	Public Sub New()
		Dim sSymbol As String

		sSymbol = String.Empty
	End Sub

	Public Sub New(ByVal oData As SerializationInfo, ByVal oContext As StreamingContext)
		MyBase.New(oData, oContext)

		Dim sSymbol As String

		sSymbol = String.Empty
	End Sub

	''' <summary>
	''' Serialization is handled entirely by the base class; this override only adds the error
	''' logging.
	''' </summary>
	<SecurityPermission(SecurityAction.Demand, SerializationFormatter:=True)>
	Public Overloads Sub GetObjectData(ByVal oData As SerializationInfo, ByVal oContext As StreamingContext) Implements ISerializable.GetObjectData
		Dim sEC As String = String.Empty
		Try

			MyBase.GetObjectData(oData, oContext)

		Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sEC)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEC, False)
		End Try
	End Sub

	Public Overrides Function Name() As String
		Dim sEC As String = String.Empty
		Try
			Name = "NSP"
		Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sEC)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEC, False)
		End Try
	End Function


	Public Overrides Function Description() As String
		Dim sEC As String = String.Empty
		Try
			Description = "NSP-31"
		Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sEC)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEC, False)
		End Try
	End Function


	Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String, ByVal oDB As DAO.Database, ByVal oADOConn As OleDb.OleDbConnection)
		Dim sEC As String = String.Empty
		Try

			Dim sFile As String
			' Path of the NSP-31 support strategy file under the application folder, built from
			' pieces.
			sFile = AppPath & "\Data" & Mid("ABCDEFGHIJKLMNOPQRSTUVWXYZ", 2, 1) & "ase\" & "N" & "SP-" & 31.ToString & ".otnsp"
			' The ID prefix comes from the strategy path when either database handle is missing,
			' otherwise from the database name. For example a strategy path ending in
			' "MyStrat.ots" with msUniqueID "B7" gives "MyStrat^B7".
			If oDB Is Nothing = True Or oADOConn Is Nothing = True Then
				moStrategy.UniqueID = System.IO.Path.GetFileNameWithoutExtension(sStrategyPath) & "^" & msUniqueID
			Else
				moStrategy.UniqueID = System.IO.Path.GetFileNameWithoutExtension(oDB.Name) & "^" & msUniqueID
			End If
			mbDisabled = Not FileExists(sFile)
			' Settings are loaded only from an existing support file, so a missing file leaves the
			' inner strategy unloaded and the block disabled.
			If mbDisabled = False Then _
				moStrategy.LoadSettings(sFile, sProfilePath, sResultsPath, "<strategy-file-password>", Nothing, Nothing)

			' Clearing the flag keeps a block that was only loaded from being treated as modified.
			mbDirty = False

		Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sEC)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEC, False)
		End Try
	End Sub


	Friend Overrides Function CompileStrategy() As Boolean
		Dim sProjectProfile As String

		sProjectProfile = "_~"

		' Produces the profile name "_~NSP-31", which is passed to CompileNSPBlock.
		sProjectProfile = sProjectProfile & "N" & "SP-" & 31.ToString

		CompileStrategy = CompileNSPBlock(sProjectProfile)

	End Function


	Public Overrides Sub Analyze(ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal bOptimize As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As INSSymbol, ByVal oResult As CVotingResultBase, ByRef oSignals As CVotingSignalsBase, ByRef anScoreLong() As Short, ByRef anScoreShort() As Short)
		Dim sEC As String = String.Empty
		Try

			' Both authorization and the presence of the support file are required. Otherwise
			' nothing is computed and the signals and score arrays are left as this method
			' received them.
			If goSecurity.AuthorizedNSP31 Then
				If mbDisabled = False Then
					MyBase.Analyze(oDP, nPeriodicity, nCompression, nStartRec, nNumRec, bOptimize, tSettings, oSymbol, oResult, oSignals, anScoreLong, anScoreShort)
				End If
			End If
		Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sEC)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEC, False)
		End Try
	End Sub

	Public Overrides Function EditSettings(ByVal sProfileName As String, ByVal sStrategyPath As String, ByVal delAddBlock As DelegateAddStrategyMakerBlock) As Boolean
		Dim sEC As String = String.Empty
		Try

			' Passing Nothing for both delegates skips the wizard branch, so this call only shows
			' one of the status messages.
			EditSettings = EditSettingsEx(sProfileName, sStrategyPath, Nothing, Nothing)

		Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sEC)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEC, False)
		End Try
	End Function


	Public Overrides Function EditSettingsEx(ByVal sProfileName As String, ByVal sPath As String, ByVal delAddParam As DelegateAddStrategyFinderParameter, ByVal delAddBlock As DelegateAddStrategyMakerBlock) As Boolean
		Dim sEC As String = String.Empty
		Try

			' Checks run in order: wizard request, missing support file, then authorization. Every
			' path returns False, because the settings are never editable.
			If Not delAddParam Is Nothing Then


				MsgBox(TL("This block does not have any parameters which can be added to a Strategy Wizard experiment."), MsgBoxStyle.Information, TL("Strategy Wizard"))

				EditSettingsEx = False
				Exit Function
			End If


			If mbDisabled = True Then
				MsgBox(TL("The NSP-31 support file is missing.  Please run the installation."), MsgBoxStyle.Exclamation, "Not installed")
				EditSettingsEx = False
				Exit Function
			End If


			If goSecurity.AuthorizedNSP31 = True Then
				MsgBox(TL("NSP-31 is a proprietary block. You cannot edit settings."), MsgBoxStyle.Exclamation, "Can't edit")
			Else
				MsgBox(TL("You are not authorized to use NSP-31."), MsgBoxStyle.Exclamation, "Not Authorized")
			End If
			EditSettingsEx = False

		Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sEC)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEC, False)
		End Try
	End Function

End Class
