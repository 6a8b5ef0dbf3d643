Option Strict On
Option Explicit On

Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports EldeLin


Partial Public Class CUtility

  ''' <summary>
  ''' moGroups is refilled by LoadAllGroups. The two msRemoved arrays hold the names dropped by the
  ''' latest reload and are read through GetRemovedGroups and GetRemovedTimeframes.
  ''' </summary>
  Private moGroups As List(Of String)
  Private msRemovedGroups() As String
  Private msRemovedTimeFrames() As String
  Private moTimeFrames As SortedList(Of String, CPeriod)

  '''---------------------------------------------------------------------
  ''' <summary>
  ''' Calculates all commissions for both open and close of one transaction. 
  ''' Populates total commissions.
  ''' </summary>
  ''' <param name="tCommissions">The commissions object</param>
  ''' <param name="oProfitData">A profit object to compare New and old commissions</param>
  ''' <returns> total commissions for both buy and sell of the trade.</returns>
  ''' <remarks>Calculates all commissions for both open and close of one 
  '''   transaction. Populates total commissions.</remarks>
  Public Function CalculateCommissions(ByRef tCommissions As TypeTradeCommissions, ByVal oProfitData As IProfitData, ByVal fEntryValue As Single, ByVal fExitValue As Single) As Double

    Dim sNativeStack As String = String.Empty

    Try
      ' When the exception filter accepts an error, it is logged and the function returns 0. Every
      ' member here follows this pattern and returns its type's default.
      Return modProfit.CalculateCommissions(tCommissions, oProfitData, fEntryValue, fExitValue)
    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
    End Try
  End Function

  '''---------------------------------------------------------------------
  ''' <summary>
  '''	Determines if the number of bars requested can be 
  '''	satisfied for the given "market time".
  ''' </summary>
  ''' <param name="nNumBars">
  '''	Number of bars requested.
  '''	</param>
  ''' <param name="nPeriodicity"></param>
  ''' <param name="nCompression"></param>
  ''' <param name="dMarketDate">
  '''	Current Market Time
  ''' </param>
  ''' <param name="nMaxBars">
  '''	Maximum number of bars available
  ''' </param>
  ''' <returns>
  '''	True if Number of requested bars can be satisfied
  ''' </returns>
  '''---------------------------------------------------------------------
  Public Shared Function ValidateNumBars(ByVal nNumBars As Integer, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As System.Int16, ByVal dMarketDate As Date, ByRef nMaxBars As Integer) As Boolean
    Dim sNativeStack As String = String.Empty

    Try

      Dim oPC As INSTradePeriodPC
      Dim dDate As Date

      oPC = goTradePeriodMgr.GetReference(String.Empty, goTradePeriodMgr.DefaultCountry, goTradePeriodMgr.DefaultExchange, nPeriodicity, nCompression, enuNSTimeZone.enuTZInvalid, Nothing)

      ' Probes downward one bar at a time. DateBarsAfter throws when the period cannot reach that
      ' far back, so each failure lowers the request by one. A request with no reachable history
      ' makes up to nNumBars failed calls.
      While nNumBars > 0
        Try
          '--- this is a hack to set the first day of the data without getting it, and the first day is
          ' just one year back.
          dDate = oPC.DateBarsAfter(dMarketDate, -1 * (nNumBars + 100))
          ' Set only on success. If no count works, nMaxBars keeps the caller's value and the
          ' function returns False.
          nMaxBars = nNumBars
          Exit While
        Catch ex As Exception
          nNumBars -= 1
        End Try
      End While

      ' After a successful probe nNumBars equals nMaxBars, so this is True exactly when at least
      ' one bar was reachable.
      Return (nNumBars >= 1 AndAlso nNumBars <= nMaxBars)

    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
    End Try

  End Function

  ''' <summary>
  ''' Presents a browse for folder dialog to the user. 
  ''' </summary>
  ''' <param name="sDescription">The description of the browse for folder dialog</param>
  ''' <param name="bAllowNewFolder">True to show the new folder button, false to hide it</param>
  ''' <param name="sPath">The path to display. On return this will be the path selected by the user</param>
  ''' <returns>True if user selected a directory, false if the user cancelled out of the dialog</returns>
  Public Function SelectDirectory(ByVal sDescription As String, ByVal bAllowNewFolder As Boolean, ByRef sPath As String) As Boolean
    Dim sNativeStack As String = String.Empty
    Dim oForm As FolderBrowserDialog
    Dim bRV As Boolean

    Try

      oForm = New FolderBrowserDialog

      oForm.Description = sDescription

      ' Starts at the given folder if it exists, else at its drive root, else at My Computer.
      If Directory.Exists(sPath) Then
        oForm.SelectedPath = sPath
      ElseIf Directory.Exists(Path.GetPathRoot(sPath)) Then
        oForm.SelectedPath = Path.GetPathRoot(sPath)
      Else
        oForm.RootFolder = Environment.SpecialFolder.MyComputer
      End If
      oForm.ShowNewFolderButton = bAllowNewFolder

      bRV = (oForm.ShowDialog = DialogResult.OK)
      ' sPath changes only on OK. On cancel the caller keeps its value.
      If bRV Then
        sPath = oForm.SelectedPath
      End If
      oForm.Dispose()
      oForm = Nothing

      Return bRV

    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
    End Try
  End Function

  '''---------------------------------------------------------------------
  ''' <summary>
  ''' Calculate time ratio of last trade value to confirmed value for
  ''' partial bar.
  ''' </summary>
  ''' <param name="oTP">Trade period class</param>
  ''' <param name="dOpen">DateTime bar is/was open</param>
  ''' <param name="dDateLastTrade">Time of last trade</param>
  ''' <param name="fPrevValue">Last confirmed value for specified value type</param>
  ''' <param name="fCurrentValue">Current value of specified value type</param>
  ''' <returns>Ratio of last trade value to confirmed value</returns>
  ''' <remarks>When we are not coming in on a confirmation, we want
  ''' to use the value as of the last update before the counfirmation
  ''' for live comparisons with confirmed data.  This function generates
  ''' a time ratio to give the weighting to be given the latest value
  ''' since the last confirmation before applying formulas</remarks>
  '''---------------------------------------------------------------------
  Public Shared Function CalculateTimeRatio(ByVal oTP As INSTradePeriodPC, ByVal dOpen As Date, ByVal dDateLastTrade As Date, ByVal fPrevValue As Single, ByVal fCurrentValue As Single) As Single
    Dim sNativeStack As String = String.Empty

    Try
      Dim dDouble As Double
      Dim tsCur As TimeSpan
      Dim tsPrev As TimeSpan
      Dim tsLast As TimeSpan

      If oTP.InSession(dDateLastTrade) Then

        tsCur = oTP.DateBarsAfter(dOpen, 1).Subtract(dOpen)
        tsPrev = dOpen.Subtract(oTP.DateBarsAfter(dOpen, -1))

        '--- use the smallest of last period not the current
        ' in case last value was fixed over a holiday or a
        ' period change.
        If tsPrev < tsCur Then tsCur = tsPrev

        tsLast = dDateLastTrade.Subtract(dOpen)
        dDouble = tsLast.TotalSeconds / tsCur.TotalSeconds

        ' Clamped to 0..1 so a trade before the open or past the bar's length never weights beyond
        ' either value.
        If dDouble < 0.0 Then
          dDouble = 0.0
        ElseIf dDouble > 1.0 Then
          dDouble = 1.0
        End If


      Else
        ' Outside the session the current value is taken as is.
        dDouble = 1.0
      End If


      ' Blends the previous and current value by the share of the bar that has elapsed. Example: a
      ' 60-minute bar with the last trade 15 minutes after the open gives a ratio of 0.25, so the
      ' result is 0.25 × current + 0.75 × previous.
      Return CSng(fCurrentValue * dDouble + fPrevValue * (1.0 - dDouble))
    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
    End Try

  End Function

  ''' <summary>
  ''' take the strength of a signal generated by a source and the voting rules.
  ''' Returns signal.
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks>This compatibility function is for vb6 to call the vb.net function and 
  ''' have enums mapped correctly.</remarks>
  Public Function GenerateGroupSignalVB6(ByVal nVoteMethod As enuGroupVotingMethod, _
                                         ByVal fVotePct As Single, _
                                         ByVal nNumSources As Integer, _
                                         ByVal nNumLongs As Integer, _
                                         ByVal nNumShorts As Integer) As enuSignals
    Dim sNativeStack As String = String.Empty

    Try
      ' The Integer result is cast back to enuSignals for VB6 callers.
      Return CType(GenerateGroupSignal(nVoteMethod, fVotePct, nNumSources, nNumLongs, nNumShorts), enuSignals)
    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
    End Try
  End Function

  '''<summary>
  ''' take the strength of a signal generated by a source and the voting rules.
  ''' Returns signal.
  '''</summary>
  ''' <returns></returns>
  Public Shared Function GenerateGroupSignal(ByVal nVoteMethod As enuGroupVotingMethod, ByVal fVotePct As Single, ByVal nNumSources As Integer, ByVal nNumLongs As Integer, ByVal nNumShorts As Integer) As Integer
    Dim sNativeStack As String = String.Empty
    Dim fPct As Single
    Dim nNum As Single

    Try

      GenerateGroupSignal = enuSignals.enuSignalsNone
      ' And binds tighter than Or, so this reads: no sources, or no votes either way. Either case
      ' gives snNone.
      If nNumSources = 0 Or nNumLongs = 0 And nNumShorts = 0 Then Exit Function

      Select Case nVoteMethod
        Case enuGroupVotingMethod.enuMajority
          '.5 + one vote
          fPct = 0.501
          ' Majority divides by the sources that voted, so abstainers do not block a signal.
          ' Example: 3 longs and 2 shorts give 3 / 5 = 0.6, which meets 0.501, so snLong.
          nNum = nNumLongs + nNumShorts
        Case enuGroupVotingMethod.enuAll
          fPct = 1
          ' Unanimous and percentage votes divide by all sources, so abstainers count against the
          ' signal. Example: 4 sources, 3 longs and 0 shorts give 0.75, below 1, so no signal.
          nNum = nNumSources
        Case enuGroupVotingMethod.enuPercentage
          fPct = fVotePct
          nNum = nNumSources
        Case Else
          ' An unknown voting method yields snNone.
          Exit Function
      End Select


      '-------------------------------------------------
      'Convert the number of longs to a percent and
      'then compare to the percent required to give
      'a vote
      '-------------------------------------------------
      If nNumLongs > nNumShorts Then
        '--- Handle if the longs are positive and the votes
        'are 100%
        If nNumLongs > 0 And nNumLongs / nNum >= fPct Then
          Return enuSignals.enuSignalsLong
        End If
      ElseIf nNumShorts > nNumLongs Then
        '--- Handle if the shorts are positive and the votes
        'are 100%
        If nNumShorts > 0 And nNumShorts / nNum >= fPct Then
          Return enuSignals.enuSignalsShort
        End If

      End If
      '--- if here then must be ties, or not a majority, no signal.

    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
    End Try

  End Function

  '''----------------------------------------------------------------------------------
  ''' <summary>GetDataSourceId. 
  ''' Given a data service id, return the datasource Id. Intra-day services
  ''' return "Dalriza", all others return the service id itself.</summary>
  ''' <param name="sServiceId">The data service id</param>
  ''' <returns>The datasource id</returns>
  '''----------------------------------------------------------------------------------
  Public Function GetDataSourceId(ByVal sServiceId As String) As String

    Dim sNativeStack As String = String.Empty

    Try

      ' The intra-day data source, Dalriza, is treated as a special case.

      If New CPlugins().Intraday(sServiceId) Then
        Return "Dalriza"
      End If

      Return sServiceId

    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
    End Try


  End Function

  Public Function DataSourceIdToName(ByVal nDataSourceId As Integer) As String
    Dim sNativeStack As String = String.Empty

    Try
      Select Case nDataSourceId
        Case 1001
          Return "TC2000"
        Case 1002
          Return "AIQ"
        Case 1003
          Return "CSV"
        Case 1010
          Return "OMNIDATA"

        Case Else
          ' Any id not listed above, including 0, maps to "Dalriza".
          Return "Dalriza"
      End Select


    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
    End Try


  End Function

  Public Function BadTicksFilterString(ByVal nBadTicksFilter As enuBadTicksFilter) As String
    Dim sNativeStack As String = String.Empty
    ' Every enum member name must carry a three-character prefix. A value that is not a defined
    ' member formats as its number, and Substring(3) throws when that text is shorter than three
    ' characters.
    Try

      '--- the status messages displayed to the user are the 
      ' same as the enum names but without the prefix on the front
      ' therefore this simple substring removal to get the name
      Return nBadTicksFilter.ToString.Substring(3)

    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
    End Try


  End Function

  ''' <summary>
  ''' Load all of the timeframes selected for this installation
  ''' </summary>
  ''' <param name="oIni">The ini file reference</param>
  Public Sub LoadAllTimeFrames(ByRef oIni As CIni)

    Dim sNativeStack As String = String.Empty

    Try
      Dim nNumTimeframeIndex As Integer
      Dim lIndex1 As Integer
      Dim lIndex2 As Integer
      Dim lLoop As Integer
      Dim aoTimeframes() As CPeriod
      Dim bDelete As Boolean

      lLoop = 0

      '--- Select timeframes in this installation
      nNumTimeframeIndex = oIni.LoadData("Timeframes", "NumTimeframes", 0S)
      ' A NumTimeframes of 0 gives an empty array. The list below is then emptied and every old
      ' timeframe is reported removed.
      ReDim aoTimeframes(nNumTimeframeIndex - 1)
      For lIndex1 = 0 To nNumTimeframeIndex - 1
        ' Missing ini keys fall back to the defaults given in each LoadData call.
        aoTimeframes(lIndex1) = New CPeriod(CType(oIni.LoadData("Timeframes", "Periodicity_" & lIndex1, -100), enuPeriodicity), oIni.LoadData("Timeframes", "Compression_" & lIndex1, 1S), CType(oIni.LoadData("Timeframes", "BasePeriodicity_" & lIndex1, -100), enuPeriodicity), oIni.LoadData("Timeframes", "BaseCompression_" & lIndex1, 1S), oIni.LoadData("Timeframes", "Parameters_" & lIndex1, ""))
        aoTimeframes(lIndex1).AnalyzeStrategies = oIni.LoadData("Timeframes", "Voting_" & lIndex1, False)
        aoTimeframes(lIndex1).AnalyzePatterns = oIni.LoadData("Timeframes", "Patterns_" & lIndex1, False)
      Next lIndex1

      ' Reset on every load so the report describes only the latest reload.
      ReDim msRemovedTimeFrames(-1)
      ' This must run before the Clear below, while moTimeFrames still holds the previous set. On
      ' the first load it is Nothing, so nothing is reported removed.
      If Not moTimeFrames Is Nothing Then
        ' Sized for the case where all old entries are removed, then trimmed to lLoop below. An
        ' lLoop of 0 gives an empty array.
        ReDim msRemovedTimeFrames(moTimeFrames.Count - 1)

        '--- make a report of the removed timeframes
        For lIndex1 = 0 To moTimeFrames.Count - 1
          bDelete = True
          'go through all the new periods, checkign against the old(TimeFrames var)
          For lIndex2 = 0 To nNumTimeframeIndex - 1
            'If Key ID from sorted list not in new period list, delete it
            If moTimeFrames.Keys(lIndex1) = aoTimeframes(lIndex2).Key Then
              bDelete = False
              Exit For
            End If
          Next lIndex2

          If bDelete Then
            ' This timeframe is going to be deleted
            msRemovedTimeFrames(lLoop) = moTimeFrames.Values(lIndex1).XShortDescriptionTL
            lLoop += 1
          End If
        Next lIndex1

        ReDim Preserve msRemovedTimeFrames(lLoop - 1)

      Else
        ' Here to initialize the list of timeframes when the utility object is first created.
        moTimeFrames = New SortedList(Of String, CPeriod)(nNumTimeframeIndex, StringComparer.CurrentCultureIgnoreCase)
      End If

      '--- load the new periods
      '--- reset the list and REBUILD
      moTimeFrames.Clear()
      'add all the new periods
      For lIndex1 = 0 To nNumTimeframeIndex - 1
        ' Keys must be distinct ignoring case. Add throws on a duplicate and leaves the list
        ' holding only the entries added before it.
        moTimeFrames.Add(aoTimeframes(lIndex1).Key, aoTimeframes(lIndex1))
      Next lIndex1

    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
    End Try

  End Sub

  ''' <summary>
  ''' There used to be a native groups object.  For future simplicity, it is changed
  ''' to a list here to prevent breaking clients or the DPLogic object.  
  ''' This is important now that you can change groups on a focuslist.
  ''' </summary>
  <CLSCompliant(False)> _
  Public Sub LoadAllGroups(ByRef oDb As dao.Database)

    Dim sNativeStack As String = String.Empty
    Dim sSQL As String
    Dim lRows As Integer
    Dim oRS As dao.Recordset
    Dim lLoop As Integer
    Dim bFound As Boolean
    Dim sStrategyGroup As String
    Dim lCount As Integer

    Try

      '--- select the distinct groups
      sSQL = "SELECT DISTINCT [NVIndustry] FROM [FocusList]"

      oRS = oDb.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenSnapshot)
      Try
        With oRS
          ' An empty FocusList leaves moGroups and the removed report as the previous call left
          ' them.
          If Not .EOF Then

            ' A DAO snapshot's RecordCount counts only the records visited so far, so MoveLast is
            ' needed before reading it.
            .MoveLast(0)
            lRows = .RecordCount
            .MoveFirst()

            ' "Clone" the moGroups object
            ReDim msRemovedGroups(-1)

            If Not moGroups Is Nothing Then
              ReDim msRemovedGroups(moGroups.Count - 1)
              '--- make a report of the removed groups
              For lLoop = 0 To moGroups.Count - 1
                'look for the group -- Compared
                .FindFirst("[NVindustry] = '" & SQLFixup(moGroups.Item(lLoop)) & "'")
                ' NoMatch means the old group no longer appears in the table, so it is reported
                ' removed.
                If .NoMatch Then
                  bFound = True
                Else
                  bFound = False
                End If

                If bFound Then
                  msRemovedGroups(lCount) = moGroups.Item(lLoop)
                  lCount += 1
                End If

              Next lLoop

              ' An lCount of 0 gives an empty array.
              ReDim Preserve msRemovedGroups(lCount - 1)
            Else
              moGroups = New List(Of String)(lRows)
            End If

            moGroups.Clear()
            ' FindFirst moved the cursor, so the copy starts again from the first row.
            .MoveFirst()
            For lLoop = 0 To lRows - 1
              sStrategyGroup = CStr(ScreenForNull(.Fields("NVIndustry").Value, ""))
              ' Null names become empty strings and are left out along with blank names, so
              ' moGroups.Count can be less than lRows.
              If sStrategyGroup.Trim.Length <> 0 Then
                moGroups.Add(sStrategyGroup)
              End If
              .MoveNext()
            Next lLoop

          End If
        End With
      Finally
        ' Closes the recordset whether or not reading it failed.
        oRS.Close()
      End Try
    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
    End Try

  End Sub

  ''' <summary>
  ''' Public access to removed timeframes.  In case no timeframes were removed, always at least send back
  ''' an empty array.
  ''' </summary>
  ''' <returns>removed timeframes</returns>
  Public Function GetRemovedTimeframes() As String()
    Dim sNativeStack As String = String.Empty

    Try
      If msRemovedTimeFrames Is Nothing Then msRemovedTimeFrames = New String() {}
      ' Returns the stored array itself. A caller that changes its elements changes what later
      ' calls return.
      Return msRemovedTimeFrames

    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
    End Try

  End Function

  ''' <summary>
  ''' Public access to removed groups.  In case no groups were removed, always at least send back
  ''' an empty array.
  ''' </summary>
  ''' <returns>removed groups</returns>
  Public Function GetRemovedGroups() As String()
    Dim sNativeStack As String = String.Empty

    Try
      If msRemovedGroups Is Nothing Then msRemovedGroups = New String() {}
      Return msRemovedGroups

    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
    End Try

  End Function

  ''' <summary>
  ''' Returns a copy of the loaded timeframes as an IDictionary.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public ReadOnly Property GetTimeFrames() As IDictionary(Of String, CPeriod)
    Get
      Dim sNativeStack As String = String.Empty

      Try
        If moTimeFrames Is Nothing Then
          Return Nothing
        Else
          ' Only the list is copied; the CPeriod objects are shared with moTimeFrames. The copy
          ' uses the default key comparer, so lookups on it are case-sensitive.
          Return New SortedList(Of String, CPeriod)(moTimeFrames)
        End If

      Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
        modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
      End Try

    End Get
  End Property

  ''' <summary>
  ''' Return all of the Major Index groups in the system.
  ''' </summary>
  ''' <remarks>
  ''' </remarks>
  Public ReadOnly Property GetGroups() As List(Of String)
    Get
      Dim sNativeStack As String = String.Empty

      Try

        Dim oList As List(Of String)

        ' Always a new list, empty before the first LoadAllGroups, so callers never receive
        ' Nothing or moGroups itself.
        oList = New List(Of String)
        If Not moGroups Is Nothing Then
          oList.AddRange(moGroups)
        End If

        Return oList

      Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
        modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
      End Try

    End Get
  End Property

  Public Sub ClearTimeframesAndGroups()
    Dim sNativeStack As String = String.Empty

    Try
      ' Only the removed reports are emptied. The loaded timeframes and groups stay as they are.
      ReDim msRemovedGroups(-1)
      ReDim msRemovedTimeFrames(-1)

    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
    End Try
  End Sub

  '''---------------------------------------------------------------------
  ''' <summary>
  ''' Utility function for archive object that needs to punt the periodicities
  ''' and compressions to the save function as arrays.
  ''' </summary>
  ''' <param name="anPeriod">An array of period values. Preexisting values are destroyed.</param>
  ''' <param name="anCompression">An array of compression values. Preexisting values are destroyed.</param>
  ''' <returns>Returns False if there are no timeframes loaded.</returns>
  ''' <remarks></remarks>
  '''---------------------------------------------------------------------
  Public Function LoadPCs(ByRef anPeriod() As enuPeriodicity, ByRef anCompression() As Short) As Boolean

    Dim sNativeStack As String = String.Empty

    Try

      Dim lCount As Integer
      Dim lLoop As Integer

      ' Requires a prior LoadAllTimeFrames, since moTimeFrames is Nothing until then. On False the
      ' caller's arrays are left unchanged.
      lCount = moTimeFrames.Count
      If lCount <= 0 Then
        Return False
      End If

      ReDim anPeriod(lCount - 1)
      ReDim anCompression(lCount - 1)

      ' Entries follow the sorted-key order of moTimeFrames, with the same index in both arrays.
      For lLoop = 0 To moTimeFrames.Count - 1
        anPeriod(lLoop) = moTimeFrames.Values(lLoop).Periodicity
        anCompression(lLoop) = moTimeFrames.Values(lLoop).Compression
      Next

      Return True

    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
    End Try

  End Function

  '''---------------------------------------------------------------------
  ''' <summary>
  ''' Utility function for archive object that needs to punt the periods
  ''' to the save function as an array.
  ''' </summary>
  ''' <param name="aoPeriods">An array of periods. Preexisting values are destroyed.</param>
  ''' <returns>Returns False if there are no timeframes loaded.</returns>
  ''' <remarks></remarks>
  '''---------------------------------------------------------------------
  Public Function LoadPCs(ByRef aoPeriods() As CPeriod) As Boolean

    Dim sNativeStack As String = String.Empty

    Try

      Dim lCount As Integer
      Dim lLoop As Integer
      Dim oOrigPeriod As CPeriod

      lCount = moTimeFrames.Count
      If lCount <= 0 Then
        Return False
      End If

      ReDim aoPeriods(lCount - 1)

      For lLoop = 0 To moTimeFrames.Count - 1
        oOrigPeriod = moTimeFrames.Values(lLoop)
        ' The caller receives new CPeriod objects, not the ones held in moTimeFrames.
        aoPeriods(lLoop) = New CPeriod(oOrigPeriod)
        ' The flags are assigned here so the copies match the original whatever the copy
        ' constructor sets.
        aoPeriods(lLoop).AnalyzeStrategies = oOrigPeriod.AnalyzeStrategies
        aoPeriods(lLoop).AnalyzePatterns = oOrigPeriod.AnalyzePatterns
      Next

      Return True

    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
    End Try

  End Function

  ''' <summary>
  ''' Calculate net change for given bar number.  Finds previous daily bar before
  ''' this one and use the close as the basis for calculating the change
  ''' </summary>
  ''' <param name="oDP">Bar data </param>
  ''' <param name="lRec">Record number to calculate net change calculations for</param>
  ''' <param name="fNet">Absolute net change of value for this bar vs previous bar</param>
  ''' <param name="fNetPct">Net change percent for this bar vs previous bar.</param>
  ''' <returns>Whether it was able to calculate net change.  We may not be able to do this
  ''' if we come into a chart data situation with less than 2 bars displayed and or there is not
  ''' a close value for the previous bar</returns>
  ''' <remarks>The previous bar is always taken from daily data.</remarks>
  Public Shared Function CalculateNetChange(ByVal oDP As CNSDPBase, ByVal lRec As Integer, ByRef fNet As Double, ByRef fNetPct As Double) As Boolean

    Dim sNativeStack As String = String.Empty

    Try
      Dim fCurClose As Single
      Dim fPrevClose As Single
      Dim oDayDP As CNSDPBase
      Dim lDayRec As Integer

      ' Reset first so every False return leaves both outputs at 0.
      fNet = 0
      fNetPct = 0

      ' A value of -1 selects the last record.
      If lRec = -1 Then lRec = oDP.NumRec - 1
      ' Record indexes 0 and 1 always return False.
      If lRec <= 1 Then
        Return False
      End If

      If oDP.Periodicity <> enuPeriodicity.enuPeriodDaily Then
        oDayDP = CType(oDP.GetDP(enuDPConfirmation.enuDPConfirmationTimeFrame, enuPeriodicity.enuPeriodDaily, 1S), CNSDPBase)
        ' With no daily data, or fewer than two daily records, there is no basis for the change.
        If oDayDP Is Nothing OrElse oDayDP.NumRec < 2 Then
          Return False
        End If
        lDayRec = oDayDP.FindRecordByDate(oDP.Date(lRec))
        If lDayRec >= 0 AndAlso oDayDP.Date(lDayRec).Date = oDP.Date(lRec).Date Then
          lDayRec -= 1
        End If
      Else
        oDayDP = oDP
        ' For daily data the previous close is the prior record.
        lDayRec = lRec - 1
      End If

      If lDayRec < 0 Then
        Return False
      End If

      fCurClose = oDP.Close(lRec)
      fPrevClose = oDayDP.Close(lDayRec)

      ' A zero close returns False, which also keeps the division below off zero.
      If fPrevClose = 0 Or fCurClose = 0 Then Return False

      fNet = fCurClose - fPrevClose
      ' Example: a previous close of 50 and a current close of 51.5 give fNet 1.5 and fNetPct
      ' 3.00, rounded to two decimals.
      fNetPct = Math.Round(CDbl(100 * (fCurClose - fPrevClose) / fPrevClose), 2)

      Return True

    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
    End Try

  End Function

  ''' <summary>
  ''' Increment the input date by the passed number of days (not trading days).
  ''' Check for weekends and return the next business date. Also takes negative number of days to move
  ''' back.
  ''' </summary>
  ''' <param name="dDate">Date to use as base when figuring out the next business day</param>
  ''' <param name="nNumDays">Number of days to add to the base date.</param>
  ''' <returns>A business date it is calculating the next business day with </returns>
  ''' <remarks></remarks>
  Public Shared Function NextBusinessDate(ByVal dDate As Date, ByVal nNumDays As Integer) As Date
    Dim sNativeStack As String = String.Empty

    Try
      Dim nDirection As Integer
      Dim dTemp As Date

      dTemp = dDate
      ' Zero counts as forward, but the loop never runs, so a zero step returns dDate unchanged
      ' even when it falls on a weekend.
      nDirection = CInt(IIf(nNumDays >= 0, 1, -1))
      ' Math.Abs throws OverflowException for Integer.MinValue.
      nNumDays = Math.Abs(nNumDays)

      ' Example: Friday + 1 gives Monday, Monday − 1 gives Friday, and Saturday + 1 gives Monday.
      ' Holidays are not skipped, and the time of day is kept.
      While nNumDays > 0
        dTemp = dTemp.AddDays(nDirection)
        '--- weekend days are skipped and not counted
        If dTemp.DayOfWeek = DayOfWeek.Saturday Or dTemp.DayOfWeek = DayOfWeek.Sunday Then
          GoTo IncrementAndLoop
        End If
        nNumDays -= 1
IncrementAndLoop:
      End While

      Return dTemp

    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
    End Try


  End Function

End Class
