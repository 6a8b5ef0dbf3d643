' Stores and serves per-timeframe trading signal data for one symbol. A sorted list, keyed by the
' string from CPeriod.Key(), holds one TypeSignals entry per periodicity and compression; each
' entry carries system tracks, a vote line, long and short score arrays, sources, a tick count and
' interval stats. SetVoteLine and SetVoteLineRange create an entry the first time its period is
' written, and the readers rebuild the same key and fall back to defaults when no entry exists.
' The track readers treat every entry at or above a requested timeframe as one flattened run of
' tracks, in the list's key order. Most members wrap their body in a Try whose Catch filter calls
' FilterNativeException and logs through LogError, so a caught failure yields the member's default
' value and any exception the filter declines reaches the caller.
Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Xml.Serialization
Imports EldeLin
Imports OSDataStoreAPI
Imports OSLanguage
Imports MiviVio
Imports OSStops
Imports WelmeLor.Properties
Imports OSUtility

Partial Public Class CVotingSignals
  Inherits CVotingSignalsBase
  Implements IComparable

  ''' <summary>
  ''' Bit flags: 1 &lt;&lt; 3 is 8, 1 &lt;&lt; 14 is 16384 and 1 &lt;&lt; 15 is 32768, so each sits
  ''' in its own bit and they can be combined with Or and tested with And without colliding.
  ''' </summary>
  Const SIG_NONETRIGGERED               As Integer = 1 << 3
  Private Const SIG_TRADING_LONG As Integer = 1 << 14
  Private Const SIG_TRADING_SHORT As Integer = 1 << 15

  Private msSymbol                    As String
  ''  Symbol specific information
  Private msCountry                   As String
  Private msExchange                  As String
  Private mnSymbolType                As enuSymbolType
  Private mbVotePassed                As Boolean
  Private msUniqueId                  As String
  Private mbHasTracks                 As Boolean
  Private mbHasVote                   As Boolean
  Private mbHasFilters                As Boolean

  Private maoTree()                   As CVotingSignalsBase
  ''' <summary>
  ''' Central store read by every period-based member below: keys come from CPeriod.Key() and values
  ''' are TypeSignals. Because this is a SortedList, GetByIndex walks entries in key order, and that
  ''' order decides how NumTracks, TrackSignals and TrackSignalsRange number the flattened tracks.
  ''' </summary>
  Private mcolSignals                 As SortedList                                     ''  Indexed By Period
  Private mcolAlignSignals            As SortedDictionary(Of String, CVotingSignalsBase) ''  Indexed By Unique Id

  Private mdLastBackTestDate          As Date
  Private moDPLastBackTest            As CNSDPBase

#Region "Member Accessors"

#Region "Symbol Specific Information"

  ''' <summary>
  ''' The Catch runs only when FilterNativeException returns True for the exception, after it has
  ''' filled sNativeInfo with native details that are appended to the logged stack trace; the
  ''' property then returns Nothing. Every wrapped member below follows this same pattern.
  ''' </summary>
  Public Overrides ReadOnly Property Symbol() As String
    Get
      Dim sNativeInfo As String = String.Empty
      Try
        Symbol = msSymbol
      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
      End Try
    End Get
  End Property

  ''' <summary>
  ''' Stores the value exactly as given, with no check for Nothing or an empty string.
  ''' </summary>
  Public Overrides Sub SetSymbol(ByVal sSymbol As String)
    Dim sNativeInfo As String = String.Empty
    Try
      Me.msSymbol = sSymbol
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
  End Sub

  Public Overrides ReadOnly Property Country() As String
    Get
      Dim sNativeInfo As String = String.Empty
      Try
        Country = msCountry
      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
      End Try
    End Get
  End Property

  Public Overrides Sub SetCountry(ByVal sCountry As String)
    Dim sNativeInfo As String = String.Empty
    Try
      Me.msCountry = sCountry
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
  End Sub

  Public Overrides ReadOnly Property Exchange() As String
    Get
      Dim sNativeInfo As String = String.Empty
      Try
        Exchange = msExchange
      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
      End Try
    End Get
  End Property

  Public Overrides Sub SetExchange(ByVal sExchange As String)
    Dim sNativeInfo As String = String.Empty
    Try
      Me.msExchange = sExchange
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
  End Sub

  ''' <summary>
  ''' If SetSymbolType has never been called, this returns the enum's zero value, which is the
  ''' field's default.
  ''' </summary>
  Public Overrides ReadOnly Property SymbolType() As enuSymbolType
    Get
      Dim sNativeInfo As String = String.Empty
      Try
        SymbolType = mnSymbolType
      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
      End Try
    End Get
  End Property

  Public Overrides Sub SetSymbolType(ByVal nSymbolType As enuSymbolType)
    Dim sNativeInfo As String = String.Empty
    Try
      Me.mnSymbolType = nSymbolType
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
  End Sub

  ''' <summary>
  ''' Reads the BTBegin, BTLength, FTBegin and FTLength values from tStats of the entry for this
  ''' exact period and returns them through the ByRef arguments. When no entry exists, all four are
  ''' set to -1, which callers can tell apart from a real begin of 0. If the filter catches an
  ''' exception, the arguments keep whatever values they held before the call.
  ''' </summary>
  Public Sub GetOptimizationIntervals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef nBegBT As Integer, ByRef nLenBT As Integer, ByRef nBegFT As Integer, ByRef nLenFT As Integer)
    Dim sNativeInfo As String = String.Empty
    Try
      Dim sKey As String = New CPeriod(nPeriodicity, nCompression).Key()
      Dim oTypeSignal As TypeSignals

      ''  Is the object in the collection
      If mcolSignals.ContainsKey(sKey) Then
        ''  Yes - get the stored object
        oTypeSignal = DirectCast(mcolSignals(sKey), TypeSignals)

        nBegBT = oTypeSignal.tStats.BTBegin
        nLenBT = oTypeSignal.tStats.BTLength
        nBegFT = oTypeSignal.tStats.FTBegin
        nLenFT = oTypeSignal.tStats.FTLength
      Else
        ''  No
        nBegBT = -1
        nLenBT = -1
        nBegFT = -1
        nLenFT = -1
      End If
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
  End Sub

  ''' <summary>
  ''' Default property keyed by exact period. The getter returns 0, the Integer default, when no
  ''' entry exists, because no Return runs. The setter has no Try and never creates an entry: a
  ''' value written for a period with no entry yet, for example before SetVoteLine or
  ''' SetVoteLineRange, is discarded.
  ''' </summary>
  Default Public Overrides Property TickCount(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    Get
      Dim sNativeInfo As String = String.Empty
      Dim sKey As String
      Dim oTypeSignal As TypeSignals

      Try
        ''  Get the key
        sKey = New CPeriod(nPeriodicity, nCompression).Key()

        ''  Is the object in the collection
        If mcolSignals.ContainsKey(sKey) Then
          ''  Yes - get the stored object
          oTypeSignal = DirectCast(mcolSignals(sKey), TypeSignals)
          Return oTypeSignal.nTickCount
        End If
      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
      End Try
    End Get

    Set(ByVal value As Integer)
      Dim sKey As String
      Dim oTypeSignal As TypeSignals

      ''  Get the key
      sKey = New CPeriod(nPeriodicity, nCompression).Key()

      ''  Is the object in the collection
      If mcolSignals.ContainsKey(sKey) Then
        ''  Yes - get the stored object
        oTypeSignal = DirectCast(mcolSignals(sKey), TypeSignals)
        oTypeSignal.nTickCount = value
      End If
    End Set
  End Property

#End Region

#Region "Tracks"

  ''' <summary>
  ''' Adds up nNumTracks over every entry whose period is at or above the requested one. This uses
  ''' the same test that TrackSignals and TrackSignalsRange apply, so indexes 0 to the result minus
  ''' 1 are the ones those methods can resolve. Example: qualifying entries with 3 and 2 tracks and
  ''' a finer entry with 4 give 5.
  ''' </summary>
  Public Overrides Function NumTracks(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    Dim sNativeInfo As String = String.Empty
    Dim nIndex As Integer
    Dim oTypeSignal As TypeSignals
    Dim nTotalTracks As Short
    Dim nNumTracks As Integer

    Try
      ''  Loop through all objects and total the tracks
      For nIndex = 0 To mcolSignals.Count - 1
        oTypeSignal = DirectCast(mcolSignals.GetByIndex(nIndex), TypeSignals)
        ' Periodicities are compared by their enum value, so a higher value counts as coarser. Or
        ' and And here evaluate both operands, which is harmless with plain comparisons.
        If oTypeSignal.nPeriodicity > nPeriodicity Or (oTypeSignal.nPeriodicity = nPeriodicity And oTypeSignal.nCompression >= nCompression) Then
          nNumTracks = oTypeSignal.nNumTracks
          nTotalTracks = nTotalTracks + nNumTracks
        End If
      Next

      ''  And return it
      NumTracks = nTotalTracks
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
  End Function

  ''' <summary>
  ''' Resolves nIndex as a position in the concatenated tracks of the qualifying entries, in list
  ''' order. It returns that track's nNumSignals and passes back its name, flags, timeframe, signal,
  ''' record and pattern arrays. When nIndex is at or past the total, or no entry qualifies, it
  ''' returns 0 and leaves the ByRef arguments unchanged.
  ''' </summary>
  Public Overrides Function TrackSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, _
                                         ByRef sSystemName As String, ByRef bPassed As Boolean, ByRef bForced As Boolean, ByRef nSystemPeriodicity As enuPeriodicity, ByRef nSystemCompression As Short, ByRef anSig() As Integer, ByRef anRec() As Integer, ByRef atPatternInfo() As TypePatternSystemInfo, ByRef lColor As Integer) As Integer
    Dim sNativeInfo As String = String.Empty
    Dim oTypeSignals As TypeSignals
    Dim nIndexTmp As Integer
    Dim nNumSignals As Integer

    Try
      For nIndexTmp = 0 To mcolSignals.Count - 1
        oTypeSignals = DirectCast(mcolSignals.GetByIndex(nIndexTmp), TypeSignals)

        ''  Is the periodicity less than the one we are looking at or Is it the same with a lower compression
        If oTypeSignals.nPeriodicity > nPeriodicity Or (oTypeSignals.nPeriodicity = nPeriodicity And oTypeSignals.nCompression >= nCompression) Then

          ''  Have we found the object
          If (nIndex - oTypeSignals.nNumTracks) < 0 Then

            ''  Yes - pass back the information
            With oTypeSignals.atTracks(nIndex)
              sSystemName = .sSystem
              bPassed = .bPassed
              bForced = .bForced
              nSystemPeriodicity = .nPeriodicity
              nSystemCompression = .nCompression
              anSig = .anSig
              anRec = .anRec
              atPatternInfo = .atPatternInfo
              nNumSignals = .nNumSignals
            End With

            Return nNumSignals
          End If

          ''  No
          nIndex = nIndex - oTypeSignals.nNumTracks
        End If
      Next
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
    Return 0
  End Function

  ''' <summary>
  ''' Uses the same flattened-index walk as TrackSignals, but fetches the signals through the
  ''' track's GetSignalsRange for the window that starts at nStartRec and spans nNumRec records. It
  ''' returns that call's result, or 0 when the index falls past every qualifying entry.
  ''' </summary>
  Public Overrides Function TrackSignalsRange(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByVal nStartRec As Integer, ByVal nNumRec As Integer, _
                                              ByRef sSystemName As String, ByRef bPassed As Boolean, ByRef bForced As Boolean, ByRef nSystemPeriodicity As enuPeriodicity, ByRef nSystemCompression As Short, ByRef anSig() As Integer, ByRef lColor As Integer) As Integer
    Dim sNativeInfo As String = String.Empty
    Dim oTypeSignals As TypeSignals
    Dim nIndexTmp As Integer
    Dim nNumSignals As Integer

    Try
      For nIndexTmp = 0 To mcolSignals.Count - 1
        oTypeSignals = DirectCast(mcolSignals.GetByIndex(nIndexTmp), TypeSignals)

        ''  Is the periodicity less than the one we are looking at or Is it the same with a lower compression
        If oTypeSignals.nPeriodicity > nPeriodicity Or (oTypeSignals.nPeriodicity = nPeriodicity And oTypeSignals.nCompression >= nCompression) Then

          ''  Have we found the object
          If (nIndex - oTypeSignals.nNumTracks) < 0 Then

            ''  Yes - pass back the information
            With oTypeSignals.atTracks(nIndex)
              sSystemName = .sSystem
              bPassed = .bPassed
              bForced = .bForced
              nSystemPeriodicity = .nPeriodicity
              nSystemCompression = .nCompression
              ' Nothing is passed for the pattern-info output, because this overload returns no
              ' pattern or record arrays to its caller.
              nNumSignals = .GetSignalsRange(nStartRec, nNumRec, anSig, Nothing)
            End With

            Return nNumSignals
          End If

          ''  No
          nIndex = nIndex - oTypeSignals.nNumTracks
        End If
      Next
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
    Return 0
  End Function

  ''' <summary>
  ''' Unlike TrackSignals, this looks only at the entry for the exact period, and nIndex counts
  ''' within that entry's atTracks rather than across the flattened list. With no entry, or with
  ''' nIndex at or past nNumTracks, the CPeriod built from the requested periodicity and compression
  ''' comes back unchanged. Otherwise it is reinitialised to the track's data periodicity and
  ''' compression. It returns Nothing if the filter catches an exception.
  ''' </summary>
  Public Function TrackSignalsDataTimeframe(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer) As CPeriod
    Dim sNativeInfo As String = String.Empty
    Dim oTypeSignals As TypeSignals
    Dim oPeriod As CPeriod
    Dim sKey As String

    Try
      oPeriod = New CPeriod(nPeriodicity, nCompression)
      sKey = oPeriod.Key()

      If mcolSignals.ContainsKey(sKey) Then
        oTypeSignals = DirectCast(mcolSignals(sKey), TypeSignals)
        If nIndex < oTypeSignals.nNumTracks Then
          ' The data periodicity and compression are each passed twice, with an empty string as
          ' the last argument, so the returned period reports the track's data timeframe instead
          ' of the requested one.
          oPeriod.Initialize(oTypeSignals.atTracks(nIndex).nDataPeriodicity, oTypeSignals.atTracks(nIndex).nDataCompression, oTypeSignals.atTracks(nIndex).nDataPeriodicity, oTypeSignals.atTracks(nIndex).nDataCompression, "")
        End If
      End If
      Return oPeriod
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
  End Function

#End Region

#Region "Vote Line"

  ''' <summary>
  ''' Only the getter is wrapped in Try; the setter is a plain store. The getter returns False until
  ''' the setter has been called.
  ''' </summary>
  Public Overrides Property VotedPassed() As Boolean
    Get
      Dim sNativeInfo As String = String.Empty
      Try
        VotedPassed = mbVotePassed
      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
      End Try
    End Get
    Set(ByVal value As Boolean)
      mbVotePassed = value
    End Set
  End Property

  ''' <summary>
  ''' Returns the vote line's signal count for the exact period, or 0 when that period has no entry.
  ''' </summary>
  Public Overrides Function NumVotedSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    Dim sNativeInfo As String = String.Empty
    Dim oTypeSignal As TypeSignals
    Dim sKey As String

    Try
      ''  Get the key
      sKey = New CPeriod(nPeriodicity, nCompression).Key()

      ''  Is the object in the collection
      If mcolSignals.ContainsKey(sKey) Then
        ''  Yes - get the stored object
        oTypeSignal = DirectCast(mcolSignals(sKey), TypeSignals)
        Return oTypeSignal.tVoteLine.nNumSignals
      Else
        Return 0
      End If
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
  End Function

  ''' <summary>
  ''' Passes back the vote line's signal, record and pattern arrays together with the period's long
  ''' and short score arrays, and returns the vote line's nNumSignals. When no entry exists it
  ''' returns 0, the Function default, and leaves every ByRef argument as it was.
  ''' </summary>
  Public Overrides Function VotedSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef anSig() As Integer, ByRef anRec() As Integer, ByRef atPatternInfo() As TypePatternSystemInfo, ByRef anLongScore() As Short, ByRef anShortScore() As Short) As Integer
    Dim sNativeInfo As String = String.Empty
    Dim oTypeSignal As TypeSignals
    Dim sKey As String

    Try
      ''  Get the key
      sKey = New CPeriod(nPeriodicity, nCompression).Key()

      ''  Is the object in the collection
      If mcolSignals.ContainsKey(sKey) Then
        ''  Yes - get the signals
        oTypeSignal = DirectCast(mcolSignals(sKey), TypeSignals)
        With oTypeSignal.tVoteLine
          anSig = .anSig
          anRec = .anRec
          atPatternInfo = .atPatternInfo
        End With
        ' The scores come from the TypeSignals entry itself, not from tVoteLine. They are the
        ' arrays that SetVoteLine or SetVoteLineRange stored.
        anLongScore = oTypeSignal.anLongScore
        anShortScore = oTypeSignal.anShortScore
        Return oTypeSignal.tVoteLine.nNumSignals
      End If
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
  End Function

  ''' <summary>
  ''' Leaves windowing of signals, patterns and scores to the entry's GetSignalsRange for nStartRec
  ''' and nNumRec, and returns its result. It returns 0 when the period has no entry.
  ''' </summary>
  Public Overrides Function VotedSignalsRange(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef anSig() As Integer, ByRef atPatternInfo() As TypePatternSystemInfo, ByRef anLongScore() As Short, ByRef anShortScore() As Short) As Integer
    Dim sNativeInfo As String = String.Empty
    Dim sKey As String

    Try
      ''  Get the key
      sKey = New CPeriod(nPeriodicity, nCompression).Key()

      ''  Is the object in the collection
      If mcolSignals.ContainsKey(sKey) Then
        ''  Yes - get the signals
        Return DirectCast(mcolSignals(sKey), TypeSignals).GetSignalsRange(nStartRec, nNumRec, anSig, atPatternInfo, anLongScore, anShortScore)
      End If
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
  End Function

  ''' <summary>
  ''' Returns the entry's asSources array and its nNumSources count; the count is read from the
  ''' entry, not from the array's length. It returns 0 with asSource untouched when the period has
  ''' no entry.
  ''' </summary>
  Public Overrides Function VotedSignalsSource(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef asSource() As String) As Integer
    Dim sNativeInfo As String = String.Empty
    Dim oTypeSignal As TypeSignals
    Dim sKey As String

    Try
      ''  Get the key
      sKey = New CPeriod(nPeriodicity, nCompression).Key()

      ''  Is the object in the collection
      If mcolSignals.ContainsKey(sKey) Then
        ''  Yes - get the signals
        oTypeSignal = DirectCast(mcolSignals(sKey), TypeSignals)
        asSource = oTypeSignal.asSources
        Return oTypeSignal.nNumSources
      End If
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
  End Function

  ''' <summary>
  ''' Same as TrackSignalsDataTimeframe, but takes the data periodicity and compression from the
  ''' vote line, so it needs no track index. It returns the requested period unchanged when no entry
  ''' exists.
  ''' </summary>
  Public Function VotedSignalsDataTimeframe(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As CPeriod
    Dim sNativeInfo As String = String.Empty
    Dim oTypeSignals As TypeSignals
    Dim oPeriod As CPeriod
    Dim sKey As String

    Try
      oPeriod = New CPeriod(nPeriodicity, nCompression)
      sKey = oPeriod.Key()
      If mcolSignals.ContainsKey(sKey) Then
        oTypeSignals = DirectCast(mcolSignals(sKey), TypeSignals)
        oPeriod.Initialize(oTypeSignals.tVoteLine.nDataPeriodicity, oTypeSignals.tVoteLine.nDataCompression, oTypeSignals.tVoteLine.nDataPeriodicity, oTypeSignals.tVoteLine.nDataCompression, "")
      End If
      Return oPeriod
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
  End Function

  ''' <summary>
  ''' Creates the period's entry if it is missing, then replaces its vote line with a new TypeTrack
  ''' named "VoteLine". The new track has both flags set to True, the requested timeframe and white
  ''' as its colour. It also sets the entry's long and short score arrays by the rules below.
  ''' Calling it again for the same period overwrites the previous vote line and scores.
  ''' </summary>
  Public Overrides Sub SetVoteLine(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nNumRec As Integer, ByVal nNumSignals As Integer, ByRef anSig() As Integer, ByRef anRec() As Integer, ByRef atPatternInfo() As TypePatternSystemInfo, ByRef anLongScore() As Short, ByRef anShortScore() As Short)
    Dim sNativeInfo As String = String.Empty
    Dim sKey As String

    Try
      ' The same CPeriod supplies the lookup key and the periodicity and compression given to the
      ' vote line, so the two always agree.
      Dim oPeriod As New CPeriod(nPeriodicity, nCompression)
      Dim oTypeSignal As TypeSignals
      sKey = oPeriod.Key()

      ''  Is the object in the collection
      If mcolSignals.ContainsKey(sKey) Then
        ''  Yes - get the stored object
        oTypeSignal = DirectCast(mcolSignals(sKey), TypeSignals)
      Else
        ''  No - create a new one
        oTypeSignal = New TypeSignals(nPeriodicity, nCompression)
        mcolSignals.Add(sKey, oTypeSignal)
      End If

      With oTypeSignal
        .tVoteLine = New TypeTrack("VoteLine", True, True, oPeriod.Periodicity, oPeriod.Compression, nNumSignals, anSig, anRec, atPatternInfo, Color.White.ToArgb)

        ' With no signals, any supplied scores are ignored and both arrays are replaced by
        ' zero-filled arrays of nNumRec elements. Example: nNumRec 250 gives two arrays of 250
        ' zeros, and nNumRec 0 gives New Short(-1) {}, an empty array.
        If nNumSignals = 0 Then
          .anLongScore = New Short(nNumRec - 1) {}
          .anShortScore = New Short(nNumRec - 1) {}
        Else
          ' A supplied score array is copied element by element, so later changes to the caller's
          ' array do not reach the stored scores. The stored length follows the supplied array,
          ' not nNumRec. A missing array becomes nNumRec zeros.
          If anLongScore IsNot Nothing Then
            .anLongScore = New Short(anLongScore.Length - 1) {}
            anLongScore.CopyTo(.anLongScore, 0)
          Else
            .anLongScore = New Short(nNumRec - 1) {}
          End If
          If anShortScore IsNot Nothing Then
            .anShortScore = New Short(anShortScore.Length - 1) {}
            anShortScore.CopyTo(.anShortScore, 0)
          Else
            .anShortScore = New Short(nNumRec - 1) {}
          End If
        End If
      End With
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
  End Sub

  ''' <summary>
  ''' Works like SetVoteLine, but builds the vote line through the TypeTrack overload that takes
  ''' nStartRec and nNumRec in place of a signal count and a record array.
  ''' </summary>
  Public Overrides Sub SetVoteLineRange(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef anSig() As Integer, ByRef atPatternInfo() As TypePatternSystemInfo, ByRef anLongScore() As Short, ByRef anShortScore() As Short)
    Dim sNativeInfo As String = String.Empty
    Dim sKey As String

    Try
      Dim oPeriod As New CPeriod(nPeriodicity, nCompression)
      Dim oTypeSignal As TypeSignals
      sKey = oPeriod.Key()

      ''  Is the object in the collection
      If mcolSignals.ContainsKey(sKey) Then
        ''  Yes - get the stored object
        oTypeSignal = DirectCast(mcolSignals(sKey), TypeSignals)
      Else
        ''  No - create a new one
        oTypeSignal = New TypeSignals(nPeriodicity, nCompression)
        mcolSignals.Add(sKey, oTypeSignal)
      End If

      With oTypeSignal
        .tVoteLine = New TypeTrack("VoteLine", True, True, oPeriod.Periodicity, oPeriod.Compression, nStartRec, nNumRec, anSig, atPatternInfo, Color.White.ToArgb)

        ' Example: nStartRec 0 with nNumRec 0 stores two empty score arrays. In every other case,
        ' each supplied array is copied in. A score argument passed as Nothing leaves the entry's
        ' current array in place, which for a newly created entry is whatever the TypeSignals
        ' constructor set.
        If nStartRec + nNumRec = 0 Then
          .anLongScore = New Short() {}
          .anShortScore = New Short() {}
        Else
          If anLongScore IsNot Nothing Then
            .anLongScore = New Short(anLongScore.Length - 1) {}
            anLongScore.CopyTo(.anLongScore, 0)
          End If
          If anShortScore IsNot Nothing Then
            .anShortScore = New Short(anShortScore.Length - 1) {}
            anShortScore.CopyTo(.anShortScore, 0)
          End If
        End If
      End With
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
  End Sub

#End Region

#End Region

End Class
