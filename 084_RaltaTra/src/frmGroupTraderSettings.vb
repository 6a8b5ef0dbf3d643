' Shows a dialog with two tabs, each holding a group trader settings control, and exports group
' and ETF components to a CSV file. InitializeNSComponents places both controls over placeholder
' labels. The second control is placed only when AuthorizedGroupTrader3 passes. Initialize must
' run before GetSettings: it restores the saved window position and tab, loads the settings into
' the controls and removes the ETF tab for users without that authorization. Closing saves the
' position and the active tab name, which the next Initialize reads back.
Option Explicit

Imports System.io
Imports System.Runtime.InteropServices

Imports OSUtility
Imports EldeLin.modGlobals
Imports EldeLin.modLocalize
Imports EldeLin.modOTError

Public Class frmGroupTraderSettings
	Inherits EldeLin.frmBase

	Friend ctlGroupSettings1 As New ctlGroupTraderSettings
	''' <summary>
	''' Same control type as the group one; Initialize passes True as its last argument, while the
	''' group control gets False.
	''' </summary>
	Friend ctlETFSettings1 As New ctlGroupTraderSettings

	Protected Overrides Sub TranslateForm()
		Me.Text = TL("Group Trader Settings")

		cmdOK.Text = TL("&OK")
		cmdCancel.Text = TL("&Cancel")
	End Sub

	Protected Overrides Sub InitializeNSComponents()
		' Copies the designer label's parent, size, location, anchor and dock, so the label
		' decides where the control appears and how it resizes.
		ctlGroupSettings1.Parent = lblctlGroupSettings.Parent
		ctlGroupSettings1.Size = lblctlGroupSettings.Size
		ctlGroupSettings1.Location = lblctlGroupSettings.Location
		ctlGroupSettings1.Anchor = lblctlGroupSettings.Anchor
		ctlGroupSettings1.Dock = lblctlGroupSettings.Dock

		' Without this authorization the ETF control gets no parent, so it is never shown; its tab
		' is removed later in Initialize.
		If goSecurity.AuthorizedGroupTrader3() Then
			ctlETFSettings1.Parent = lblctlETFSettings.Parent
			ctlETFSettings1.Size = lblctlETFSettings.Size
			ctlETFSettings1.Location = lblctlETFSettings.Location
			ctlETFSettings1.Anchor = lblctlETFSettings.Anchor
			ctlETFSettings1.Dock = lblctlETFSettings.Dock
		End If
	End Sub

	Public Sub Initialize(ByVal asField() As String, _
		ByVal asCaption() As String, _
		ByVal nNumFields As Integer, _
		ByVal tGroupSettings As EldeLin.TypeGroupTraderSettings, _
		ByVal tETFSettings As EldeLin.TypeGroupTraderSettings)

		Dim sEH As String = String.Empty
		Try
			Dim iniScans As CIni = New CIni(modAppUtils.UserAppPath & "\CysaTro.otd", "INI")
			' Sets (200, 100) before the call, so this is the location passed to
			' RestoreFormPosition alongside the current size.
			Me.Location = New Point(200, 100)
			iniScans.RestoreFormPosition(Me, Me.Name, Me.Location, Me.Size)
			iniScans.Dispose()

			ctlGroupSettings1.Initialize(asField, asCaption, nNumFields, tGroupSettings, False)
			If goSecurity.AuthorizedGroupTrader3() Then
				ctlETFSettings1.Initialize(asField, asCaption, nNumFields, tETFSettings, True)
			Else
				' Index 1 is taken to be the ETF tab. It is removed before the saved tab is
				' restored, so a saved ETF tab name no longer matches and the default tab stays
				' selected.
				Me.tabSettings.TabPages.RemoveAt(1)
			End If

			' Set Active Tab
			Dim sActiveTab As String = goGlobals.goIni.LoadData(Me.Name, "ActiveTab", String.Empty)
			' ContainsKey matches tab Name values, which is what the Closing handler saves.
			If sActiveTab <> String.Empty AndAlso Me.tabSettings.TabPages.ContainsKey(sActiveTab) = True Then
				Me.tabSettings.SelectedTab = Me.tabSettings.TabPages(sActiveTab)
			End If

			If goSecurity.AuthorizedDalrizaInternal Then
				' The height is the group control's height plus four button heights; for example,
				' 400 + 4 × 23 = 492.
				Me.Size = New Size(Me.Size.Width, Me.ctlGroupSettings1.Size.Height + 4 * Me.cmdOK.Size.Height)
			End If
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEH)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEH, False)
		End Try
	End Sub

	''' <summary>
	''' Overwrites the structures passed in; without AuthorizedGroupTrader3, tETFSettings is
	''' returned untouched.
	''' </summary>
	Public Sub GetSettings(ByRef tGroupSettings As EldeLin.TypeGroupTraderSettings, _
		ByRef tETFSettings As EldeLin.TypeGroupTraderSettings)

		Dim sEH As String = String.Empty
		Try
			ctlGroupSettings1.GetSettings(tGroupSettings)
			If goSecurity.AuthorizedGroupTrader3() Then Me.ctlETFSettings1.GetSettings(tETFSettings)
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEH)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEH, False)
		End Try
	End Sub

	Private Sub frmGroupTraderSettings_Closing(ByVal sender As Object, _
		ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing


		Dim sEH As String = String.Empty
		Try
			Dim iniScans As CIni = New CIni(modAppUtils.UserAppPath & "\CysaTro.otd", "INI")
			iniScans.SaveFormPosition(Me, Me.Name)
			iniScans.Dispose()

			' Save Active Tab
			goGlobals.goIni.SaveData(Me.Name, "ActiveTab", Me.tabSettings.SelectedTab.Name)
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEH)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEH, True)
		End Try
	End Sub

	Private Sub cmdExportETFs_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdExportETFs.Click
		Dim sEH As String = String.Empty
		Try
			Dim sSymbols() As EldeLin.tSymbol
			Dim nNumSymbols As Integer
			Dim tSymInfo As TypeHistoryInfo

			Dim sListSymbols As String = goLanbeTro.FLList
			Dim goOmni As CLanraFen = goLanraFen

			goLanbeTro.GetListSymbols(sListSymbols, True, sSymbols, nNumSymbols)

			' Stops before any file or folder is created when the list has no symbols.
			If nNumSymbols = 0 Then
				MessageBox.Show("No symbols have been found in the Focus List.", "No Symbols Found", MessageBoxButtons.OK, MessageBoxIcon.Warning)
				Exit Sub
			End If

			If Not Directory.Exists(modAppUtils.UserAppPath & "\Export") Then Directory.CreateDirectory(modAppUtils.UserAppPath & "\Export")
			' The name follows a yyyyMMdd pattern, and the writer opens with append False, so a
			' second export on the same day replaces the first file.
			Dim sFilePath As String = modAppUtils.UserAppPath & "\Export\Groups_ETFs_" & Format(Now.Year, "0000") & Format(Now.Month, "00") & Format(Now.Day, "00") & ".csv"
			Dim nNumGroups As Integer
			Using writer As New StreamWriter(sFilePath, False)
				writer.WriteLine("Group/ETF,#Components,Component,GCorr,GBeta,GRelStr,Weight")

				Dim oTempSymbol As CNSSymbol
				Dim uComponentSymbols() As CNSSymbol
				Dim nNumComponentSymbols As Integer
				For i As Integer = 0 To nNumSymbols - 1
					If GetSymbolInfo(sSymbols(i).sCountry, sSymbols(i).sSymbol, tSymInfo) = True Then
						' nClass is a bit mask; And gives a nonzero value, treated as True, when
						' the ETF flag is set.
						If tSymInfo.tSymbol.nType = EldeLin.enuSymbolType.enuSymbolTypeGroup OrElse (tSymInfo.tSymbol.nClass And enuSymbolClass.enuETF) Then
							nNumGroups += 1

							oTempSymbol = New CNSSymbol(sSymbols(i).sSymbol, sSymbols(i).sCountry, sSymbols(i).sExchange, sSymbols(i).nSymbolType)
							nNumComponentSymbols = goOmni.GetComponentSymbols(oTempSymbol, uComponentSymbols, String.Empty)

							If nNumComponentSymbols = 0 Then Continue For

							For ii As Integer = 0 To nNumComponentSymbols - 1
								' Zero GCorr, GBeta or GRelStr values are written as empty cells,
								' and others are rounded to two places (0.8567 becomes 0.86).
								' Weight is filled only for ETFs, not plain groups.
								writer.WriteLine(String.Format("{0},{1},{2},{3},{4},{5},{6}", _
									sSymbols(i).sSymbol, _
									nNumComponentSymbols, _
									uComponentSymbols(ii).Symbol, _
									If(uComponentSymbols(ii).GCorr <> 0.0, Math.Round(uComponentSymbols(ii).GCorr, 2).ToString(), String.Empty), _
									If(uComponentSymbols(ii).GBeta <> 0.0, Math.Round(uComponentSymbols(ii).GBeta, 2).ToString(), String.Empty), _
									If(uComponentSymbols(ii).GRelStr <> 0.0, Math.Round(uComponentSymbols(ii).GRelStr, 2).ToString(), String.Empty), _
									If(tSymInfo.tSymbol.nType <> EldeLin.enuSymbolType.enuSymbolTypeGroup, Math.Round(uComponentSymbols(ii).Weight, 2).ToString(), String.Empty)))
							Next ii
						End If
					End If
				Next i
			End Using

			If nNumGroups = 0 Then
				MessageBox.Show("No Groups/ETFs have been found in the Focus List.", "No Groups/ETFs Found", MessageBoxButtons.OK, MessageBoxIcon.Warning)
			Else
				MessageBox.Show("Groups/ETFs info has been exported to " & sFilePath, "Groups/ETFs Exported", MessageBoxButtons.OK, MessageBoxIcon.None)
			End If
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEH)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEH, True)
		End Try
	End Sub
End Class
