' Holds a profile's DSS settings: two flags, a signal rank, a list of market filters and a
' priority number for each filter name, all read and written through a CIni object. LoadSettings
' is the only place the filter list and the priority dictionary are created, so it must run before
' any filter method or SaveSettings, and each call replaces both collections. Filters are stored
' in the "DSS" section as a count plus numbered keys. Priorities go in "DSSMBPriority" as P1, P2
' and so on, whose values are filter names. Enabled checks ignore case, while priority lookups
' match names exactly.
Option Strict On
Option Explicit On
Option Infer Off

Imports EldeLin
Imports EldeLin.modOTError
Imports System.Runtime.InteropServices

''' <summary>
''' ComClass exposes the class to COM under the given class and interface identifiers; COM creation
''' uses the public constructor with no parameters.
''' </summary>
<ComClass("D4ABA0F0-20E8-4852-8234-4685C9E7927E", "BA0BD6FF-E092-4a1a-B38B-30C0E945AAD8")>
Public Class CProfileDSSSettings


#Region "Local Variables"
    Private mbDSSActivated As Boolean
    Private mbCountInTradeSignals As Boolean
    Private msSignalRank As String
    ''' <summary>
    ''' This order is the order saved to and loaded from the numbered MarketFilter keys, and the
    ''' order used for priorities when none are stored.
    ''' </summary>
    Private mcolMarketFilters As List(Of String)
    ''' <summary>
    ''' Maps a filter name to its priority, and SaveSettings writes lower numbers first; the default
    ''' comparer makes keys case-sensitive, and several names may share one number.
    ''' </summary>
    Private mcolMarketFiltersPriority As Dictionary(Of String, Integer)
#End Region


#Region "Constructors / Destructors"
    Public Sub New()
        MyBase.New()
    End Sub
#End Region


#Region "Properties"


    ''' <summary>
    ''' Is DSS Activated?
    ''' </summary>
    Public Property DSSActivated As Boolean
        Get
            Dim sNativeMessage As String = String.Empty

            ' The Catch runs only when FilterNativeException returns True; otherwise the exception
            ' propagates, as in every member of this class.
            Try
                DSSActivated = mbDSSActivated
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
            End Try
        End Get
        Set(value As Boolean)
            mbDSSActivated = value
        End Set
    End Property


    ''' <summary>
    ''' Is Bet Amount affected by count in trade signals option?
    ''' </summary>
    Public Property CountInTradeSignals As Boolean
        Get
            Dim sNativeMessage As String = String.Empty

            Try
                CountInTradeSignals = mbCountInTradeSignals
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
            End Try
        End Get
        Set(value As Boolean)
            mbCountInTradeSignals = value
        End Set
    End Property


    ''' <summary>
    ''' How much do we care about the relative ranking of runner's in a race?
    ''' </summary>
    Public Property SignalRank As String
        Get
            Dim sNativeMessage As String = String.Empty

            Try
                SignalRank = msSignalRank
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
            End Try
        End Get
        Set(value As String)
            msSignalRank = value
        End Set
    End Property


    ''' <summary>
    ''' Market filters
    ''' </summary>
    Public ReadOnly Property MarketFilters As List(Of String)
        Get
            Dim sNativeMessage As String = String.Empty

            Try
                ' Returns the live list, not a copy, so changes a caller makes show up here and in
                ' the next SaveSettings.
                MarketFilters = mcolMarketFilters
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
            End Try
        End Get
    End Property


#End Region


#Region "Methods"


#Region "Public Methods"
    ''' <summary>
    ''' Set Market filters
    ''' </summary>
    Public Sub SetMarketFilters(colMarketFilters As List(Of String))
        Dim sNativeMessage As String = String.Empty

        Try
            Dim sMarketFilter As String

            ' Clears in place rather than replacing the list, so references obtained from
            ' MarketFilters see the new content; passing that same list in empties it before the
            ' copy and leaves no filters. Priorities are untouched, so a dropped filter keeps its
            ' dictionary entry and is still saved.
            mcolMarketFilters.Clear()
            For Each sMarketFilter In colMarketFilters
                mcolMarketFilters.Add(sMarketFilter)
            Next
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
        End Try
    End Sub


    ''' <summary>
    ''' Clear marketfilters
    ''' </summary>
    Public Sub ClearMarketFilters()
        Dim sNativeMessage As String = String.Empty

        Try
            mcolMarketFilters.Clear()
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
        End Try
    End Sub


    ''' <summary>
    ''' Is Market Filter Enabled
    ''' </summary>
    Public Function MarketFilterEnabled(sMarketFilter As String) As Boolean
        Dim sNativeMessage As String = String.Empty

        Try
            ' Compares using the current culture and ignores case, so "Win" matches "win", unlike
            ' the priority dictionary.
            MarketFilterEnabled = mcolMarketFilters.Contains(sMarketFilter, StringComparer.CurrentCultureIgnoreCase)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
        End Try
    End Function


    ''' <summary>
    ''' What priority does a marketfilter have?
    ''' </summary>
    Public Function GetMarketFilterPriority(sMarketFilter As String) As Integer
        Dim sNativeMessage As String = String.Empty

        Try
            Dim nPriority As Integer

            If mcolMarketFiltersPriority.TryGetValue(sMarketFilter, nPriority) Then
                GetMarketFilterPriority = nPriority
                Exit Function
            End If

            ' A name with no stored priority gets Integer.MaxValue, which places it after every
            ' ranked filter when priorities are compared in ascending order.
            GetMarketFilterPriority = Integer.MaxValue
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
        End Try
    End Function


    ''' <summary>
    ''' Set Market filter priority
    ''' </summary>
    Public Sub SetMarketFilterPriority(sMarketFilter As String, nPriority As Integer)
        Dim sNativeMessage As String = String.Empty

        Try
            ' The literal 0 goes to a ByRef parameter, so VB supplies a temporary and the found
            ' value is discarded. Removing and then adding replaces an existing entry, so each
            ' name keeps one entry.
            If mcolMarketFiltersPriority.TryGetValue(sMarketFilter, 0) Then
                mcolMarketFiltersPriority.Remove(sMarketFilter)
            End If

            mcolMarketFiltersPriority.Add(sMarketFilter, nPriority)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
        End Try
    End Sub
#End Region


#Region "Friend Methods"
    ''' <summary>
    ''' Load Profile Settings
    ''' </summary>
    Public Sub LoadSettings(oIni As CIni)
        Dim sNativeMessage As String = String.Empty

        Try
            Dim sMarketFilter As String
            Dim nMarketFilters As Integer
            Dim nLoop As Integer
            Dim sMarketFilterPriority As String
            Dim nPriority As Integer

            ' Counter shared by both branches below; it starts at 1, so the first filter, or the
            ' name in P1, gets priority 1.
            nPriority = 1

            ' New collections on each call, so a list obtained from MarketFilters before this call
            ' no longer belongs to this object.
            mcolMarketFilters = New List(Of String)
            mcolMarketFiltersPriority = New Dictionary(Of String, Integer)

            mbDSSActivated = oIni.LoadData("DSS", "Activated", False)
            mbCountInTradeSignals = oIni.LoadData("DSS", "CountInTrade", False)
            msSignalRank = oIni.LoadData("DSS", "SignalRank", "Relative Strength")
            ' The count bounds the loop, so numbered keys beyond it are ignored even if present.
            nMarketFilters = oIni.LoadData("DSS", "NumMarketFilters", 0)

            For nLoop = 1 To nMarketFilters
                sMarketFilter = oIni.LoadData("DSS", "MarketFilter_" & NumericToUS(nLoop), String.Empty)
                ' Empty entries are skipped, so the list can end up shorter than NumMarketFilters.
                If sMarketFilter <> String.Empty Then
                    mcolMarketFilters.Add(sMarketFilter)
                End If
            Next

            sMarketFilterPriority = oIni.LoadData("DSSMBPriority", "P1", String.Empty)

            ' An absent P1 means no stored priorities; filters A, B and C then get 1, 2 and 3. A
            ' filter name listed twice makes Add throw, which skips the rest of the load.
            If sMarketFilterPriority = String.Empty Then
                'There is no market filter priority set yet, so will use the order of the marketfilters!
                For Each sMarketFilter In mcolMarketFilters
                    mcolMarketFiltersPriority.Add(sMarketFilter, nPriority)
                    nPriority += 1
                Next
            Else
                ' Reads P1, P2 and so on until the first empty value, so P1, P2 and P4 yield only
                ' two entries; a name repeated in the section makes Add throw. Filters not named
                ' here get no entry, so GetMarketFilterPriority returns Integer.MaxValue for them.
                Do
                    sMarketFilterPriority = oIni.LoadData("DSSMBPriority", "P" & NumericToUS(nPriority), String.Empty)
                    If sMarketFilterPriority = String.Empty Then
                        'Market filter priority not set so cant be any more
                        Exit Do
                    Else
                        'Market filter priority set
                        mcolMarketFiltersPriority.Add(sMarketFilterPriority, nPriority)
                        nPriority += 1
                    End If
                Loop
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
        End Try
    End Sub

    ''' <summary>
    ''' Save Profile Settings
    ''' </summary>
    Public Sub SaveSettings(oIni As CIni)
        Dim sNativeMessage As String = String.Empty

        Try
            Dim nLoop As Integer

            oIni.SaveData("DSS", "Activated", mbDSSActivated)
            oIni.SaveData("DSS", "CountInTrade", mbCountInTradeSignals)
            oIni.SaveData("DSS", "SignalRank", msSignalRank)
            ' LoadSettings reads only this many MarketFilter keys, so numbered keys left over from
            ' a longer earlier save stay in the file but are ignored.
            oIni.SaveData("DSS", "NumMarketFilters", mcolMarketFilters.Count)

            For nLoop = 0 To mcolMarketFilters.Count - 1
                oIni.SaveData("DSS", "MarketFilter_" & NumericToUS(nLoop + 1), mcolMarketFilters(nLoop))
            Next

            ' The whole section is removed first so stale P keys from a longer earlier set cannot
            ' survive. Because LoadSettings stops only at the first gap, a leftover key just past
            ' the new end would otherwise extend the loaded list.
            oIni.DeleteSection("DSSMBPriority")

            ' Sorted by ascending priority; OrderBy is stable, so names sharing a number keep the
            ' dictionary's enumeration order.
            Dim colPriorities As List(Of KeyValuePair(Of String, Integer)) = mcolMarketFiltersPriority.OrderBy(Function(kvp As KeyValuePair(Of String, Integer)) kvp.Value).ToList()

            ' For example, A=5, B=2 and C=9 are written as P1=B, P2=A and P3=C, and load back as
            ' B=1, A=2 and C=3, so the order survives a round trip but the numbers do not. An
            ' empty dictionary writes no keys, and the next load then derives priorities from the
            ' filter order.
            For nLoop = 0 To colPriorities.Count - 1
                ' Written inverted, with the key being "P" plus the position in priority order,
                ' numbered from 1 without gaps, and the value the filter name.
                oIni.SaveData("DSSMBPriority", "P" & NumericToUS(nLoop + 1), colPriorities(nLoop).Key)
            Next
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
        End Try
    End Sub
#End Region


#End Region

End Class
