' Wraps a trade plan template as a strategy block. The template is read from and written to tables
' in the strategy's Jet database, while the entry-type setting and the settings date live in a
' CIni store keyed by the block's unique ID. Two templates are kept: moBaseTemplate is the stored
' copy that is saved and serialized, and moTemplate is a working clone rebuilt from it after each
' load, save, deserialization or accepted edit. LoadSettings must run before SetEntryType, since
' it sets msStrategyPath. Most members catch an exception only when FilterNativeException accepts
' it and then log it, so a function that catches one falls through and returns its type's default.
#Region "Imports"

Imports EldeLin
Imports OSUtility
Imports MiviVio
Imports System.ComponentModel
Imports System.Data.OleDb
Imports System.Runtime.Serialization
Imports System.Security.Permissions

#End Region

<Serializable()> Partial Public Class CBlockTradePlans
	Inherits CStrategyBlockBase
	Implements ISerializable

	' ##############################################################
	' CONSTANTS
	' ##############################################################
#Region "Constants"

	''' <summary>
	''' Fixed name returned by Name(); it does not depend on the loaded template.
	''' </summary>
	Private Const BLOCK_NAME As String = "TradePlans"

       ''' <summary>Start off with available space to hold 10 TP objects.</summary>
       Private Const INITIAL_TPORDER_SIZE As Integer = 10
       Private Const MIN_QUANTITY As Single = 0.000001

#End Region


       ' ##############################################################
       ' MEMBER VARIABLES
       ' ##############################################################
#Region "Member Variables"

       ''' <summary>
       ''' Path of the strategy database, set by LoadSettings from the given path or from the DAO
       ''' database's name; SetEntryType writes its INI data here, so it is unset until a load has
       ''' run.
       ''' </summary>
       Friend msStrategyPath As String

       ''' <summary>Shortened name without the path or extension.</summary>
       ''' <remarks>Used to provide a user-friendly display for the current strategy.</remarks>
       Private msStrategyDisplayName As String

       ''' <summary>The voting block associated with this order block.</summary>
       Private moVote As CBlockVoting
	''' <summary>
	''' Taken from the global goTradePlanManager in New and used for every template clone, the
	''' editor dialog and spread plan setup.
	''' </summary>
	Private moTradePlanMgr As ITradePlanManager
	''' <summary>
	''' Stored template: loaded from the database, written back by SaveSettings and serialized by
	''' GetObjectData. It is Nothing when no trade plan has been set, which Description reports as
	''' having no plan.
	''' </summary>
	Private moBaseTemplate As ITradePlanTemplate
	''' <summary>
	''' Working clone of moBaseTemplate, rebuilt whenever the base changes; Stops and
	''' TradePlanTemplate read this copy, so changes made to it are dropped at the next save or
	''' accepted edit.
	''' </summary>
	Private moTemplate As ITradePlanTemplate
	''' <summary>
	''' Which entries are allowed; read from TradePlanExecution/EnterTrades with enuBoth as the
	''' default and written back by SetEntryType.
	''' </summary>
	Private mnEntryType As ITradePlan.enuEntryType
	Private mbOneOrderOnly As Boolean
	''' <summary>
	''' True only when a base template exists and passed ValidateForStrategies at the last load,
	''' deserialization or dirtying edit.
	''' </summary>
	Private mbTemplateValid As Boolean
	''' <summary>
	''' Set in LoadSettings from goVote.IsAIStrategy, using the display name.
	''' </summary>
	Private mbAIStrategy As Boolean

       Private msLastLoggedSymbol As String

#End Region


	' ##############################################################
	' SERIALIZATION
	' ##############################################################
#Region "Serialization"

	''' <summary>
	''' A new block uses the trade plan manager the host registered (goTradePlanManager), has the
	''' voting block for its chained child signals and the settings LoadSettings gives when
	''' nothing is stored (all entries allowed). LoadSettings reads its template.
	''' </summary>
	Public Sub New()
		moTradePlanMgr = goTradePlanManager
		moVote = New CBlockVoting
		' An empty CIni yields the defaults, including the 1970-01-01 settings date that
		' LoadSettings treats as never stored.
		Call ApplySettings(New CIni)
		' A fresh block has nothing saved yet, so it starts dirty.
		mbDirty = True
	End Sub

	''' <summary>
	''' Rebuilds a block from data written by GetObjectData; the keys "manTradePlan" and "oIni" must
	''' match between the two methods.
	''' </summary>
	Protected Sub New(ByVal oData As SerializationInfo, ByVal oContext As StreamingContext)
		' Runs the default constructor first, so the manager, vote block and default settings
		' exist before the stored values overwrite them.
		Me.New()

		Dim oIni As CIni
		Dim nError As ITradePlan.enuValidationError
		Dim abTemplate() As Byte = CType(oData.GetValue("manTradePlan", GetType(Byte())), Byte())

		' Only the base template is stored; the working copy is cloned from it on the next line.
		moBaseTemplate = TemplateFromBinary(msUniqueID, moTradePlanMgr, msStrategyDisplayName, abTemplate)
		moTemplate = moTradePlanMgr.CloneTemplate(moBaseTemplate)

		Dim sError As String
		' A missing template or a failed validation marks the block invalid rather than throwing.
		mbTemplateValid = If(moBaseTemplate IsNot Nothing AndAlso moBaseTemplate.ValidateForStrategies(nError, sError), True, False)

		oIni = CType(oData.GetValue("oIni", GetType(CIni)), CIni)
		Call ApplySettings(oIni)

		' A deserialized block counts as unsaved and gets a new settings date, replacing any date
		' that came from the stored INI.
		mbDirty = True
		mdSettingsDate = Now

	End Sub

	''' <summary>
	''' Callers must hold the SerializationFormatter permission for this method to run.
	''' </summary>
	<SecurityPermission(SecurityAction.Demand, SerializationFormatter:=True)>
	Protected Sub GetObjectData(ByVal oData As SerializationInfo, ByVal oContext As StreamingContext) Implements ISerializable.GetObjectData

		Dim oIni As New CIni
		Dim abTemplate() As Byte

		' Stores moBaseTemplate, not the working clone, so runtime changes to moTemplate are not
		' carried over.
		Call TemplateToBinary(moBaseTemplate, abTemplate)
		oData.AddValue("manTradePlan", abTemplate, GetType(Byte()))

		' The settings go into a fresh CIni, which is itself serialized under "oIni".
		Call SaveINISettings(oIni)
		oData.AddValue("oIni", oIni, GetType(CIni))

	End Sub

#End Region

	' ##############################################################
	' PASS-THROUGH PROPERTIES
	' ##############################################################
#Region "Pass-Through Properties"

	''' <summary>
	''' Collects compiled stops from virtual conditions in every step of the working template, long
	''' plan first and then short plan. Absent or uncompiled stops are skipped, and with no template
	''' the list is empty.
	''' </summary>
	Friend ReadOnly Property Stops() As List(Of CStopBase)
		Get
			Dim oStops As New List(Of CStopBase)
			If Not moTemplate Is Nothing Then
				For Each oStep As ITradeStep In moTemplate.LongPlan.Steps
					For Each oCond As ITradeCondition In oStep.Conditions
						If (oCond.ConditionType = ITradeCondition.enuConditionType.enuVirtual) Or (oCond.ConditionType = ITradeCondition.enuConditionType.enuVirtual) Then
							If Not oCond.Stop Is Nothing Then
								If oCond.Stop.Compiled Then
									oStops.Add(oCond.Stop)
								End If
							End If
						End If
					Next oCond
				Next oStep
				For Each oStep As ITradeStep In moTemplate.ShortPlan.Steps
					For Each oCond As ITradeCondition In oStep.Conditions
						If (oCond.ConditionType = ITradeCondition.enuConditionType.enuVirtual) Or (oCond.ConditionType = ITradeCondition.enuConditionType.enuVirtual) Then
							If Not oCond.Stop Is Nothing Then
								If oCond.Stop.Compiled Then
									oStops.Add(oCond.Stop)
								End If
							End If
						End If
					Next oCond
				Next oStep
			End If
			Return oStops
		End Get
	End Property

	Public Overrides Function Name() As String

		Const sPROCEDURE As String = "Name()"

		Dim sTempStr As String = String.Empty

		Try
			Return BLOCK_NAME
		Catch oEx As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sTempStr)
			Call LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & CR2 & "NATIVE EXCEPTION INFO/STACK:" & CR & sTempStr)
		End Try

	End Function

	Public Overrides Function Description() As String

		Const sPROCEDURE As String = "Description()"

		Dim sTempStr As String = String.Empty
		Dim sNotBased As String
		Dim sBased As String = ""

		Try
			sNotBased = TL("No Trade Plan")

			' A base template without a name also counts as having no plan.
			If moBaseTemplate Is Nothing OrElse moBaseTemplate.TemplateName Is Nothing Then
				Return sNotBased
			Else
				' TL fills %1 with the template name; for example, a template named Breakout gives
				' the translated text "Based on: Breakout".
				sBased = TL("Based on: %1", moBaseTemplate.TemplateName)
				Return sBased
			End If
		Catch oEx As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sTempStr)
			Call LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & CR2 & "NATIVE EXCEPTION INFO/STACK:" & CR & sTempStr)
		End Try

	End Function

	Public Overrides Function LongDescription() As String

		Const sPROCEDURE As String = "LongDescription()"

		Dim sTempStr As String = String.Empty

		Try
			Return "Evaluates signals and executes trade plans."
		Catch oEx As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sTempStr)
			Call LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & CR2 & "NATIVE EXCEPTION INFO/STACK:" & CR & sTempStr)
		End Try

	End Function

	Public Overrides ReadOnly Property Symbol() As String
		Get

			Const sPROCEDURE As String = "Symbol()"

			Dim sTempStr As String = String.Empty

			Try
				' Always an empty string; the block itself carries no symbol.
				Return ""
			Catch oEx As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sTempStr)
				Call LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & CR2 & "NATIVE EXCEPTION INFO/STACK:" & CR & sTempStr)
			End Try

		End Get
	End Property

	Public Overrides ReadOnly Property Timeframe() As Integer
		Get

			Const sPROCEDURE As String = "Timeframe()"

			Dim sTempStr As String = String.Empty

               Try
                   Return 0        ' Trade plans are associated with the symbol (and timeframe) they trade, not with the block itself
               Catch oEx As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sTempStr)
                   Call LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & CR2 & "NATIVE EXCEPTION INFO/STACK:" & CR & sTempStr)
               End Try

           End Get
       End Property

       Public Overrides ReadOnly Property AcceptsMultipleConnections() As Boolean
           Get

               Const sPROCEDURE As String = "AcceptsMultipleConnections()"

               Dim sTempStr As String = String.Empty

               Try
                   Return True
               Catch oEx As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sTempStr)
                   Call LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & CR2 & "NATIVE EXCEPTION INFO/STACK:" & CR & sTempStr)
               End Try

           End Get
       End Property

       Public Overrides ReadOnly Property HasTracks() As Boolean
           Get

               Const sPROCEDURE As String = "HasTracks()"

               Dim sTempStr As String = String.Empty

               Try
                   Return False
               Catch oEx As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sTempStr)
                   Call LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & CR2 & "NATIVE EXCEPTION INFO/STACK:" & CR & sTempStr)
               End Try

           End Get
       End Property

       Public Overrides ReadOnly Property HasVote() As Boolean
           Get

               Const sPROCEDURE As String = "HasVote()"

               Dim sTempStr As String = String.Empty

               Try
                   Return True                 ' Moved plans have to communicate with the vote block so now it has a Vote...
               Catch oEx As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sTempStr)
                   Call LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & CR2 & "NATIVE EXCEPTION INFO/STACK:" & CR & sTempStr)
               End Try

           End Get
       End Property

       Public Overrides ReadOnly Property HasFilters() As Boolean
           Get

               Const sPROCEDURE As String = "HasFilters()"

               Dim sTempStr As String = String.Empty

               Try
                   Return False
               Catch oEx As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sTempStr)
                   Call LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & CR2 & "NATIVE EXCEPTION INFO/STACK:" & CR & sTempStr)
               End Try

           End Get
       End Property

       Public Overrides ReadOnly Property AllowedAsLastBlock() As Boolean
           Get

               Const sPROCEDURE As String = "AllowedAsLastBlock()"

               Dim sTempStr As String = String.Empty

               Try
                   Return True
               Catch oEx As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sTempStr)
                   Call LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & CR2 & "NATIVE EXCEPTION INFO/STACK:" & CR & sTempStr)
               End Try

           End Get
       End Property

	''' <summary>
	''' Exposes the working clone, not the stored base, so callers see the copy that saves and
	''' accepted edits replace.
	''' </summary>
	Public ReadOnly Property TradePlanTemplate() As ITradePlanTemplate
		Get

			Const sPROCEDURE As String = "TradePlanTemplate()"

			Dim sTempStr As String = String.Empty

			Try
				Return moTemplate
			Catch oEx As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sTempStr)
				Call LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & CR2 & "NATIVE EXCEPTION INFO/STACK:" & CR & sTempStr)
			End Try

		End Get
	End Property

#End Region


	' ##############################################################
	' LOAD
	' ##############################################################
#Region "Load"

	''' <summary>
	''' Overload without an open database: passing Nothing for both makes the full overload open its
	''' own connection on sStrategyPath.
	''' </summary>
	Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String)

		Const sPROCEDURE As String = "LoadSettings()"

		Dim sTempStr As String = String.Empty

		Try
			Call LoadSettings(sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, Nothing, Nothing)
		Catch oEx As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sTempStr)
			Call LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & CR2 & "NATIVE EXCEPTION INFO/STACK:" & CR & sTempStr)
		End Try

	End Sub

	Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String, ByVal oDB As DAO.Database, ByVal oADOConn As OleDbConnection)

		Const sPROCEDURE As String = "LoadSettings()"

		Dim sTempStr As String = String.Empty

		Try
			' Or evaluates both sides. If either the DAO database or the OLE DB connection is
			' missing, the given path is used; only when both are supplied does the DAO database's
			' name win.
			If oDB Is Nothing Or oADOConn Is Nothing Then
				msStrategyPath = sStrategyPath
			Else
				msStrategyPath = oDB.Name
			End If

			' For example, a path ending in Momentum.mdb gives the display name Momentum, which is
			' used in progress text, template loading and the AI strategy check.
			msStrategyDisplayName = IO.Path.GetFileNameWithoutExtension(msStrategyPath)

			goProcess.ProcessMajor = TL("Loading: %1: %2", msStrategyDisplayName, msUniqueID)

			' The INI store opens on the same path and unique ID, reusing the DAO database when
			' one was passed.
			Dim oINI As New CIni(msStrategyPath, msUniqueID, sStrategyPassWord, oDB)

			Dim oDBRegS As CADOConnection

			' Without a caller's connection, a Jet OLE DB 4.0 connection is built on the strategy
			' file with the strategy password; otherwise the caller's connection is wrapped.
			If oADOConn Is Nothing Then
				oDBRegS = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sStrategyPath, sStrategyPassWord)
			Else
				oDBRegS = New CADOConnection(oADOConn)
			End If

			Try

				' A wrapped connection may already be open, so it is opened only when closed.
				If oDBRegS.State = ConnectionState.Closed Then oDBRegS.Open()

				' The version check runs before any template data is read.
				Call CheckVersion(oINI, oDBRegS)

				' The loaded template becomes the base, and the working template is a separate
				' clone of it.
				moBaseTemplate = LoadTemplateData(moTradePlanMgr, msStrategyDisplayName, msUniqueID, oDBRegS)
	               moTemplate = moTradePlanMgr.CloneTemplate(moBaseTemplate)

				Dim nError As ITradePlan.enuValidationError

				' nError receives the validation error, but only the pass/fail result is kept.
				mbTemplateValid = If(moBaseTemplate IsNot Nothing AndAlso moBaseTemplate.ValidateForStrategies(nError, ""), True, False)

				' Settings are applied after validation, overwriting the defaults set by the
				' constructor.
				ApplySettings(oINI)

				' 1970-01-01 is the default ApplySettings returns when no date is stored, so a
				' first load stamps the current time and writes it back.
				If mdSettingsDate = New Date(1970, 1, 1) Then
					mdSettingsDate = Now
					Call oINI.SaveData("General", "SettingsDate", mdSettingsDate)
				End If

				mbAIStrategy = goVote.IsAIStrategy(msStrategyDisplayName)

	               ' Need to update this any time the block is loaded...
	               moTradePlanMgr.UpdateSDKCollections()

			Finally
               ' Runs even when loading fails, so the INI store and the connection are released
               ' either way; the connection is closed only if it is still open.
               Call oINI.Dispose()
			If oDBRegS.State <> ConnectionState.Closed Then Call oDBRegS.Close()
			Call oDBRegS.Dispose()
			End Try
			oDBRegS = Nothing

			' Reached only when nothing above threw, so a failed load leaves the earlier dirty
			' flag as it was.
			mbDirty = False

		Catch oEx As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sTempStr)
			Call LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & CR2 & "NATIVE EXCEPTION INFO/STACK:" & CR & sTempStr)
		End Try

	End Sub

	Public Function GetEntryType() As ITradePlan.enuEntryType

		Const sPROCEDURE As String = "GetEntryType()"

		Dim sTempStr As String = String.Empty

		Try
			Return mnEntryType
		Catch oEx As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sTempStr)
			Call LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & CR2 & "NATIVE EXCEPTION INFO/STACK:" & CR & sTempStr)
		End Try

	End Function


	''' <summary>
	''' Persists the value before updating the field, so if the INI write throws, the in-memory
	''' entry type stays as it was; the block is not marked dirty.
	''' </summary>
	Public Sub SetEntryType(ByVal nEntryType As ITradePlan.enuEntryType)
		Const sPROCEDURE As String = "SetEntryType()"

		Dim sTempStr As String = String.Empty

		Try
			Using oINI As New CIni(msStrategyPath, msUniqueID)
				' Stored as an integer under the same section and key that ApplySettings reads.
				Call oINI.SaveData("TradePlanExecution", "EnterTrades", CInt(nEntryType))
			End Using
			mnEntryType = nEntryType
		Catch oEx As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sTempStr)
			Call LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & CR2 & "NATIVE EXCEPTION INFO/STACK:" & CR & sTempStr)
		End Try

	End Sub

	''' <summary>
	''' Load Intial Setting Data
	''' </summary>
	Private Sub ApplySettings(ByVal oIni As CIni)

		' Missing keys fall back to enuBoth and to the 1970-01-01 sentinel that LoadSettings
		' checks for.
		mnEntryType = oIni.LoadData("TradePlanExecution", "EnterTrades", ITradePlan.enuEntryType.enuBoth)
		mdSettingsDate = oIni.LoadData("General", "SettingsDate", New Date(1970, 1, 1))

	End Sub

#End Region


	' ##############################################################
	' SAVE
	' ##############################################################
#Region "Save"

       ''' <summary>
       ''' Writes the base template to the database at sPath and the INI settings under the unique
       ''' ID; bReSave additionally creates the trade plan table first.
       ''' </summary>
       Public Overrides Sub SaveSettings(ByVal sPath As String, ByVal bReSave As Boolean)

           Const sPROCEDURE As String = "SyncSave()"

           Dim sTempStr As String = String.Empty

           Try
               Dim oDBReg As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sPath)
               Dim oINI As New CIni(sPath, msUniqueID)
               Try

                   goProcess.ProcessMajor = TL("Saving: %1: %2", IO.Path.GetFileNameWithoutExtension(sPath), msUniqueID)

                   ' A dirty block gets a fresh settings date before the settings are written.
                   If mbDirty Then
                       mdSettingsDate = Now
                   End If

                   If bReSave Then

                       Call oDBReg.Open()

                       ' Only the re-save branch creates the trade plan table before the template
                       ' is written.
                       Call CreateTradePlanTable(msUniqueID, oDBReg)

                       ' save data
                       Call SaveTemplateData(oDBReg, moBaseTemplate, msUniqueID)

                       ' The connection is closed before the INI write; the Finally below closes
                       ' it only if an error left it open.
                       Call oDBReg.Close()

                       Call SaveINISettings(oINI)

                   Else

                       Call oDBReg.Open()

                       ' save data
                       Call SaveTemplateData(oDBReg, moBaseTemplate, msUniqueID)

                       Call oDBReg.Close()

                       Call SaveINISettings(oINI)

                       ' Now reload from the datastore
                       Call ApplySettings(oINI)

                   End If

                   ' Both branches rebuild the working template from the saved base, discarding
                   ' changes made to the old clone.
                   moTemplate = moTradePlanMgr.CloneTemplate(moBaseTemplate)

               Finally
                   If oDBReg.State <> ConnectionState.Closed Then Call oDBReg.Close()
                   Call oINI.Dispose()
                   Call oDBReg.Dispose()
               End Try

               ' Cleared only after a save that threw nothing.
               mbDirty = False

           Catch oEx As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sTempStr)
               Call LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & CR2 & "NATIVE EXCEPTION INFO/STACK:" & CR & sTempStr)
           End Try

       End Sub


#End Region

       ' ##############################################################
       ' EDIT
       ' ##############################################################
#Region "Edit"

	''' <summary>Call the TradePlan Manager to let the user edit strategy properties.</summary>
	Public Overrides Function EditSettings(ByVal sProfileName As String, ByVal sStrategyPath As String, ByVal delAddBlock As CStrategyBlockBase.DelegateAddStrategyMakerBlock) As Boolean

		Const sPROCEDURE As String = "EditSettings()"

		Dim sTempStr As String = String.Empty

		Try
			' The block-maker delegate is not passed on, so the extended editor gets neither a
			' parameter callback nor a block callback.
			Return EditSettingsEx(sProfileName, sStrategyPath, Nothing, Nothing)
		Catch oEx As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sTempStr)
			Call LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & CR2 & "NATIVE EXCEPTION INFO/STACK:" & CR & sTempStr)
		End Try

	End Function

	''' <summary>Call the TradePlan Manager to let the user edit strategy properties.</summary>
	Public Overrides Function EditSettingsEx(ByVal sProfileName As String, ByVal sPath As String, ByVal delAddParam As DelegateAddStrategyFinderParameter, ByVal delAddBlock As DelegateAddStrategyMakerBlock) As Boolean

		Const sPROCEDURE As String = "EditSettings()"

		Dim sTempStr As String = String.Empty

		Try
			Dim oBaseCheck As ITradePlanTemplate
			Dim oOrigBase As ITradePlanTemplate
			Dim nOrigEntryType As ITradePlan.enuEntryType
			Dim bFillsCheck As Boolean
			Dim bTrackDirty As Boolean
			Dim oINI As New CIni
			Dim oINI2 As New CIni

			' Stored for AddStrategyFinderParameters, which is handed to the editor only when a
			' callback is given.
			mdelAddParam = delAddParam

			' Snapshot of the settings before editing, compared below with a second snapshot to
			' detect changes.
			Call SaveINISettings(oINI)

               ' Use the instance of a base template if it exists; this preserves the tradeplan desc for the template
               If moBaseTemplate IsNot Nothing Then
                   ' For spread templates, CreateSpreadPlan runs on both plans before they are
                   ' cloned.
                   If moBaseTemplate.Target = ITradePlanTemplate.enuTemplateTarget.enuSpreads Then
                       Call moTradePlanMgr.CreateSpreadPlan(moBaseTemplate.LongPlan, True)
                       Call moTradePlanMgr.CreateSpreadPlan(moBaseTemplate.ShortPlan, True)
                   End If
                   ' Two clones are made: oOrigBase stays untouched for comparison, and oBaseCheck
                   ' is what the editor changes, so the stored base is unaffected if the editor
                   ' returns False.
                   oOrigBase = moTradePlanMgr.CloneTemplate(moBaseTemplate)
                   oBaseCheck = moTradePlanMgr.CloneTemplate(moBaseTemplate)
               Else
                   oOrigBase = Nothing
                   ' With no stored template, the editor starts from the manager's default
                   ' template and there is nothing to compare against.
                   oBaseCheck = moTradePlanMgr.TradePlanTemplate(moTradePlanMgr.DefaultTemplate)
               End If

               ' Need to preserve the original entry type settings so we can check this change later
               ' for the sake of saving CNUTS
               nOrigEntryType = mnEntryType

               If delAddParam Is Nothing Then
                   bFillsCheck = moTradePlanMgr.EditTemplate(oBaseCheck, mnEntryType, msStrategyDisplayName, False, Nothing, Me.BlockReadOnly)
               Else
                   bFillsCheck = moTradePlanMgr.EditTemplate(oBaseCheck, mnEntryType, msStrategyDisplayName, False, AddressOf Me.AddStrategyFinderParameters, Me.BlockReadOnly)
               End If

               ' Nothing is compared or changed unless EditTemplate returns True; otherwise
               ' bTrackDirty stays False, and that is what is returned.
               If bFillsCheck Then

                   Call SaveINISettings(oINI2)

                   ' Each check below runs only while no change has been found: settings first,
                   ' then the template, then the entry type.
                   bTrackDirty = (oINI.CompareTo(oINI2) <> 0)

                   ' Check for changes in the template
                   If Not oOrigBase Is Nothing Then
                       If bTrackDirty = False Then bTrackDirty = (oOrigBase.CompareTo(oBaseCheck) <> 0)
                   Else
                       ' Without an original, any template returned by the editor counts as a
                       ' change; for example, accepting the default template for a new block
                       ' dirties it.
                       If bTrackDirty = False Then bTrackDirty = (Not oBaseCheck Is Nothing)
                   End If

                   ' Compared with the value saved before the editor ran, so an entry type changed
                   ' by the editor counts as an edit.
                   If bTrackDirty = False Then bTrackDirty = (mnEntryType.CompareTo(nOrigEntryType) <> 0)

                   If bTrackDirty Then

                       ' Save changes to template!
                       moBaseTemplate = moTradePlanMgr.CloneTemplate(oBaseCheck)
                       ' The edited copy becomes the new base through a clone, and the working
                       ' template is cloned again from that base.
                       moTemplate = moTradePlanMgr.CloneTemplate(moBaseTemplate)

                       Dim sError As String
                       ' Only the working copy is compiled; on failure the user sees the error,
                       ' but the change is still kept.
                       If Not CompileTemplate(msStrategyDisplayName, msUniqueID, moTemplate, sError) Then
                           MsgBox(TL("A compiler error was encountered with your VBA Script: '%1'", sError), MsgBoxStyle.Information, TL("VBA Compiler Error"))
                       End If

                   End If

                   ' Sticky: an already dirty block stays dirty even when this edit changed
                   ' nothing.
                   mbDirty = If(mbDirty, True, bTrackDirty)

                   ' If something has dirtied us; check for a valid template...
                   If mbDirty Then
                       Dim nError As ITradePlan.enuValidationError

                       ' Validity is rechecked only when the block is dirty, and it is checked on
                       ' the base template.
                       mbTemplateValid = If(moBaseTemplate IsNot Nothing AndAlso moBaseTemplate.ValidateForStrategies(nError, ""), True, False)
                   End If

               End If

			Call oINI.Dispose()
			Call oINI2.Dispose()

			' True only when the accepted edit changed the settings, the template or the entry
			' type.
			Return bTrackDirty

		Catch oEx As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sTempStr)
			Call LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & CR2 & "NATIVE EXCEPTION INFO/STACK:" & CR & sTempStr)
		End Try

	End Function

#End Region

	' ##############################################################
	' DELETE
	' ##############################################################
#Region "Delete"

	''' <summary>
	''' Drops the block's tables from the database at sPath; each table is checked first, so missing
	''' tables are skipped.
	''' </summary>
	Public Overrides Sub DeleteSettings(ByVal sPath As String)

		Const sPROCEDURE As String = "DeleteSettings()"

		Dim sTempStr As String = String.Empty

		Try
			Dim oDBReg As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sPath)
			' Wipe them out!
               Try
                   Call oDBReg.Open()
                   ' Tables are named from the unique ID; for an ID of ABC these are ABC,
                   ' ABC_TradePlans and ABC_Data, each wrapped in brackets in the SQL.
                   If oDBReg.TableExists(msUniqueID) Then oDBReg.ExecuteNonQuery("DROP TABLE [" & msUniqueID & "]")
                   If oDBReg.TableExists(msUniqueID & "_TradePlans") Then oDBReg.ExecuteNonQuery("DROP TABLE [" & msUniqueID & "_TradePlans]")
                   If oDBReg.TableExists(msUniqueID & "_Data") Then oDBReg.ExecuteNonQuery("DROP TABLE [" & msUniqueID & "_Data]")
               Finally
                   ' The connection is released whether or not a drop failed.
                   If oDBReg.State <> ConnectionState.Closed Then Call oDBReg.Close()
                   Call oDBReg.Dispose()
               End Try
           Catch oEx As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sTempStr)
               Call LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & CR2 & "NATIVE EXCEPTION INFO/STACK:" & CR & sTempStr)
           End Try

       End Sub

#End Region

  End Class
